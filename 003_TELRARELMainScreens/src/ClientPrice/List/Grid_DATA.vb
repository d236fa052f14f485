' Reports whether the grid's cached client price list is still usable: the item must be set,
' present in the data-layer cache and unexpired; otherwise it is cleared and False returned.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace ClientPrice.List
    Friend Module Grid_DATA
        Public Property CacheItem As DAL.Framework.CacheItem

        Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If DataLayer.ClientPrice_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function
    End Module
End Namespace
