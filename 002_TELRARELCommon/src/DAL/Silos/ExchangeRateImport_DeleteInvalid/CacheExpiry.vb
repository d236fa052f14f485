Imports TELRAREL.Common.DAL.Framework.CacheItem
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ExchangeRateImport_DeleteInvalid
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the three import cache lists on RENNONOR.DataLayer, so no entry cached before the
        ''' delete is reused.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.ExchangeRate_Import.CacheItemList.Clear
            RENNONOR.DataLayer.ExchangeRate_InvalidImport.CacheItemList.Clear
            RENNONOR.DataLayer.ExchangeRate_ValidImport.CacheItemList.Clear
        End Sub

    End Class
End Namespace
