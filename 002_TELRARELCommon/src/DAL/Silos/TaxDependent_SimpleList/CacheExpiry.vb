Namespace DAL.Silos.TaxDependent_SimpleList
''' <summary>
''' Empty class with no members of its own.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace
