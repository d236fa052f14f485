Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ExchangeRateDateImport_DeleteInvalid
''' <summary>
''' Clears the cached lists that a change through ExchangeRateDateImport_DeleteInvalid makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.ExchangeRateDateImport_DeleteInvalid.CacheItemList.Clear()
        RENNONOR.DataLayer.ExchangeRateDateImport_Delete.CacheItemList.Clear()
        RENNONOR.DataLayer.ExchangeRateDateImport_Validate.CacheItemList.Clear()
    End Sub
End Class
End Namespace
