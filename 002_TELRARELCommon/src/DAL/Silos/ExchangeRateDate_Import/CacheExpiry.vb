' Declares an empty class, so nothing else is expired alongside import reads.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExchangeRateDate_Import
Public Class CacheExpiry

End Class
End Namespace
