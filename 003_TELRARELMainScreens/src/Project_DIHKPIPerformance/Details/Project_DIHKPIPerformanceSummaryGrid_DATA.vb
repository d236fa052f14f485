Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Project_DIHKPIPerformance.Details
    Friend Module Project_DIHKPIPerformanceSummaryGrid_DATA
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' False when no item is cached, when the cache entry no longer exists, or when its expiry
        ''' is at or before now. A stale item is also cleared here.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheExists(CacheItem.CacheItemID) = False Or
                   CacheItem.ExpiryDateTime <= Date.Now Then

                CacheItem = Nothing 'Make sure to reset to nothing to force AutoQuery new data from item source
                Return False
            Else
                Return True
            End If
        End Function
    End Module
End Namespace
