Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Project_DIHKPIPerformance.Details
    Friend Module Project_DIHKPIPerformanceGrid_DATA
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Or evaluates both sides, which works here only because CacheItem was already checked
        ''' against Nothing. A stale item is cleared before returning False.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheExists(CacheItem.CacheItemID) = False Or
                   CacheItem.ExpiryDateTime <= Date.Now Then

                CacheItem = Nothing 'Make sure to reset to nothing to force AutoQuery new data from item source
                Return False
            Else
                Return True
            End If
        End Function
    End Module
End Namespace
