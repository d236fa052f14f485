' Keeps one shared CacheItem for the by-complexity summary grid. IsValid returns True only when
' the item is set, still present in its data-layer cache, and expires later than now; otherwise it
' clears the item and returns False.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Project_DIHKPIPerformance.Details
    Friend Module Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheExists(CacheItem.CacheItemID) = False Or
                   CacheItem.ExpiryDateTime <= Date.Now Then

                CacheItem = Nothing 'Make sure to reset to nothing to force AutoQuery new data from item source
                Return False
            Else
                Return True
            End If
        End Function
    End Module
End Namespace
