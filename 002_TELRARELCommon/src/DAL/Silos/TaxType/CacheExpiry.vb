' Declares an empty class with no members in this namespace.
Namespace DAL.Silos.TaxType
Public Class CacheExpiry

End Class
End Namespace
