' Declares an empty CacheExpiry class that has no members.
Namespace DAL.Silos.TaxEmploymentStockOption_NonUSList
Public Class CacheExpiry
End Class
End Namespace
