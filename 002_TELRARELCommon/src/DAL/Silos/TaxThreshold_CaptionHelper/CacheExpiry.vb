' Contains no routines; the threshold expiry routines clear this cache.
Namespace DAL.Silos.TaxThreshold_CaptionHelper
Public Class CacheExpiry

End Class
End Namespace
