Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers.Extensions

Namespace DAL.Silos.WorkflowAction_SimpleList
    ''' <summary>
    ''' Each instance owns one cache. Items are reused until their ExpiryDateTime passes or the list
    ''' is cleared from outside.
    ''' </summary>
    Public Class API

        'This class contains the public interface used to retrieve data from the cache or directly from the database

#Region " Properties "

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' BlockingCollection lets several callers Add and TryTake at the same time.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "WorkflowAction_SimpleList"

        ''' <summary>
        ''' True only when exactly one cached item carries this CacheItemID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region " Methods "

        ''' <summary>
        ''' Omitting IsActive passes False, which ApplyLinq treats as no active filter. On a failed
        ''' load, the unhydrated item is returned as it stands, without the filter applied.
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = Nothing, Optional WorkflowActionID As Integer? = Nothing, Optional WorkflowStatusID As Integer? = Nothing, Optional WorkflowTypeID As Integer? = Nothing) As CacheItem

            'Creates an empty item based on template - this is so default values get set
            Dim result As New CacheItem(IsActive, WorkflowActionID, WorkflowStatusID, WorkflowTypeID) With {
                .ProcName = "usp_GetWorkflowAction_SimpleList",
                .RootName = "WorkflowAction_SimpleList",
                .RootDisplayName = "WorkflowAction_SimpleList"
            }

            ' This stays Nothing throughout the method, and every Finalise call receives it.
            Dim prevConnIdent As String = Nothing

            ' Updated on every call, cache hits included.
            RENNONOR.LastActivityDateTime = Date.Now
            ' The outer Finally hides the hour glass on every path, including a cache hit where it
            ' was never shown.
            Try

                'Trim cache to just items that have not expired
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Try and find a match
                For Each cacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending

                    'This function is triggered if the MaxRows limit has previously been hit
                    If cacheItem.IsMaxRows Then

                        'Check to see that all params match exactly
                        If Not GeneralHelpers.ExactMatch(cacheItem.IsActive, IsActive) OrElse Not GeneralHelpers.ExactMatch(cacheItem.WorkflowActionID, WorkflowActionID) OrElse Not GeneralHelpers.ExactMatch(cacheItem.WorkflowStatusID, WorkflowStatusID) OrElse Not GeneralHelpers.ExactMatch(cacheItem.WorkflowTypeID, WorkflowTypeID) Then Continue For

                        ' A truncated item may be missing rows that a wider filter needs, so it is
                        ' reused only when all four parameters match exactly.
                        result = cacheItem
                        Exit For

                    End If

                    'This function is triggered if any filter selected is in cache (it may bring back more data than the actual filter selected).
                    'Then the result will be filtered again by LINQ during the cacheItem.ApplyLinq function below in This Get function
                    If Not cacheItem.IsActive OrElse cacheItem.IsActive = IsActive Then
                        ' Together with the IsActive check above, a cached False or null was
                        ' loaded without that filter and covers any requested value. A cached
                        ' value must match the requested one through ExactMatch.
                        If Not cacheItem.WorkflowActionID.HasValue OrElse GeneralHelpers.ExactMatch(cacheItem.WorkflowActionID, WorkflowActionID) Then
                            If Not cacheItem.WorkflowStatusID.HasValue OrElse GeneralHelpers.ExactMatch(cacheItem.WorkflowStatusID, WorkflowStatusID) Then
                                If Not cacheItem.WorkflowTypeID.HasValue OrElse GeneralHelpers.ExactMatch(cacheItem.WorkflowTypeID, WorkflowTypeID) Then
                                    ' Candidates are tried latest expiry first, so the freshest
                                    ' covering item wins.
                                    result = cacheItem
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                Next

                'If item doesnt have data then load it
                If result.MasterData Is Nothing Then

                    'Assign a new identifier
                    result.CacheItemID = Date.Now.Ticks

                    'Assigns the Timeout for the Query
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(CacheDesc._WorkflowAction_SimpleList)

                    'Assigns the expiry time to item - once time has passed then the cacheItem will be refreshed from the database 
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(CacheDesc._WorkflowAction_SimpleList)

                    'Sets the maximum number of rows that can be downloaded
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(CacheDesc._WorkflowAction_SimpleList)

                    'SQL execution variables
                    Dim conn As New Framework.Connection
                    Dim sqlcmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' This ticks value is taken separately from result.CacheItemID, and it is the
                    ' one Finalise receives.
                    Dim cacheItemID As Long = Date.Now.Ticks

                    'Assign the parameters to cache so it can be saved for potential cache refresh later
                    result.Parameters = result.SQLParameters

                    ' Only a successful load reaches CacheItemList.Add. A failure is finalised
                    ' with its exception and returned uncached, so the next call queries the
                    ' database again.
                    Try

                        'Set the Hour Glass
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open Connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        'Creates new SQLCMD object
                        sqlcmd = New SqlClient.SqlCommand() With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }

                        'Set up the Parameters
                        sqlcmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        'Execute SQL
                        da.SelectCommand = sqlcmd
                        ' BeginLoadData suspends notifications, index upkeep and constraints while
                        ' Fill adds rows, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Set maxRows flag if max rows is hit
                        If dt.Rows.Count > result.MaxRows Then
                            ' Example: with MaxRows 500 and 520 rows returned, the first 500 are
                            ' kept and the item is marked. If MaxRows has no value, the comparison
                            ' yields Nothing, which If treats as False, so nothing is cut.
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If

                        'Assign values to cacheItem
                        result.MasterData = dt

                        'Add item to the collection
                        CacheItemList.Add(result)

                        'Finalises the cacheItem (setting timestamps, latency information and error information)
                        result.Finalise(prevConnIdent, cacheItemID)

                    Catch sql As SqlClient.SqlException

                        'Finalises the cacheItem (setting timestamps, latency information and error information)
                        result.Finalise(prevConnIdent, cacheItemID, Nothing, Nothing, sql)

                    Catch ex As Exception

                        'Finalises the cacheItem (setting timestamps, latency information and error information)
                        result.Finalise(prevConnIdent, cacheItemID, Nothing, ex, Nothing)

                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        da.Dispose()

                    End Try

                    'Return the unhydrated item as an error has occurred
                    If Not result.Success Then Return result

                End If

                'Handles the Max rows limit being hit on the database call
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                'Return the item with the LINQ filter applied
                Return result.ApplyLinq(IsActive, WorkflowActionID, WorkflowStatusID, WorkflowTypeID)

            Finally

                'Hide the Hour Glass
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class
End Namespace
