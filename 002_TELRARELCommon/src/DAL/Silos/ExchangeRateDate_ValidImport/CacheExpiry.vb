' Declares an empty class with no members for this silo.
Imports TELRAREL.Common.DAL.Framework.CacheItem

Namespace DAL.Silos.ExchangeRateDate_ValidImport
    Public Class CacheExpiry

    End Class
End Namespace
