' Declares an empty CacheExpiry type for the TaxPayment_IRSList silo.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.TaxPayment_IRSList
Public Class CacheExpiry

End Class
End Namespace
