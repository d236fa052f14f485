' Holds no expiry rules; the rental-period CacheExpiry clears this list's cache.
Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List
Public Class CacheExpiry
End Class
End Namespace
