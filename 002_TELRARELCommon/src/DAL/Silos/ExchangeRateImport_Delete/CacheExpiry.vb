Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExchangeRateImport_Delete
    ''' <summary>
    ''' Deleting imports changes what the import, invalid-import and valid-import silos hold. Their
    ''' caches are emptied so none of them serves rows from before the delete.
    ''' </summary>
    Public Class CacheExpiry
        ' Abcense of Save or Delete methods mean there is no process controlled expiry of data in this data warehouse.

        ''' <summary>Process related cache is set to expire, because it has been invalidated by a save or delete.</summary>
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.ExchangeRate_Import.CacheItemList.Clear()
            RENNONOR.DataLayer.ExchangeRate_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.ExchangeRate_ValidImport.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
