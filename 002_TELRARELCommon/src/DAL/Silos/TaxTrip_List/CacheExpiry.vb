' Declares an empty CacheExpiry class for the TaxTrip_List cache.
Namespace DAL.Silos.TaxTrip_List
Public Class CacheExpiry

End Class
End Namespace
