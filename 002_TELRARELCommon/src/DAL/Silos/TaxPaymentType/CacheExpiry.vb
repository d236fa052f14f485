' Empty TaxPaymentType type, declared alongside API and CacheItem.
Namespace DAL.Silos.TaxPaymentType
Public Class CacheExpiry
End Class
End Namespace
