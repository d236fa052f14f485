Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Project_DIRKPIPerformance.Details
    ''' <summary>
    ''' DATA class for the Project_DIRKPIPerformanceSummaryGrid.
    ''' </summary>
    Friend Module Project_DIRKPIPerformanceSummaryGrid_DATA

        ''' <summary>
        ''' The current usable cache item.
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Returns true if the data is currently valid, otherwise false.
        ''' </summary>
        Public Function IsValid() As Boolean

            ' As a Module, this cache item is shared by every open instance of the screen. With no
            ' item yet stored, the summary grid has to be bound.
            If (CacheItem Is Nothing) Then
                Return False
            End If

            'invalidate and rebind the grid if the data is expired or does not exist
            If (Not RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then
                ' Clearing the item makes later calls fail at the Nothing check until a new item
                ' is stored. An expiry equal to Date.Now already counts as expired.
                CacheItem = Nothing
                Return False
            End If

            'the data is valid
            Return True

        End Function

    End Module

    ''' <summary>
    ''' DATA class for the Project_DIRKPIPerformanceGrid.
    ''' </summary>
    Friend Module Project_DIRKPIPerformanceGrid_DATA

        ''' <summary>
        ''' The current usable cache item.
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Returns true if the data is currently valid, otherwise false.
        ''' </summary>
        Public Function IsValid() As Boolean

            ' The rules match the summary grid, but this check uses the
            ' Project_DIRKPIPerformanceList cache.
            If (CacheItem Is Nothing) Then
                Return False
            End If

            'invalidate and rebind the grid if the data is expired or does not exist
            If (Not RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then
                CacheItem = Nothing
                Return False
            End If

            'the data is valid
            Return True

        End Function

    End Module

End Namespace
