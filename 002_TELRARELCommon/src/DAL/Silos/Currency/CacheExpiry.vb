Namespace DAL.Silos.Currency
''' <summary>
''' Declares no members, so it holds no state and does nothing at run time.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace
