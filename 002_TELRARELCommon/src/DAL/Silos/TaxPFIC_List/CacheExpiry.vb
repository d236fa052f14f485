' Declares an empty CacheExpiry class with no members in this namespace.
Namespace DAL.Silos.TaxPFIC_List
Public Class CacheExpiry

End Class
End Namespace
