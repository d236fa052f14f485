' Declares an empty CacheExpiry class in the TaxProperty_SimpleList namespace.
Namespace DAL.Silos.TaxProperty_SimpleList
Public Class CacheExpiry

End Class
End Namespace
