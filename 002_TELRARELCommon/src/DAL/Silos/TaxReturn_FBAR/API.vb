' Serves the TaxReturn_FBAR result set through a per-instance cache of CacheItem objects. Get
' first resolves the caller's composite user name when a WebUID is given. It then drops expired
' entries and looks for a live entry whose TaxReturnID matches. On a miss it runs the stored
' procedure, using the timeout, expiry and row cap the data layer gives for that procedure, trims
' the rows to the cap, adds the item to the shared list and finalises it. Each path that reaches
' the end returns ApplyLinq's filtered copy, so the cached item's own table is never handed to a
' caller.
Imports System.Collections.Concurrent
Imports System.Data.DataTableExtensions
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.TaxReturn_FBAR
    Public Class API

        ''' <summary>
        ''' Credentials used to open a new connection on every cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Thread-safe bag of cache items shared by all Get calls on this instance; expired items
        ''' leave it only when Get purges them.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_FBAR"

        ''' <summary>
        ''' Default indexer: True only when exactly one cached item carries this ID, so both zero
        ''' matches and duplicate IDs give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A fresh item keyed on TaxReturnID is built before the cache is searched, so a miss
        ''' leaves result with no MasterData and triggers the database load below.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing,
                        Optional ByVal WebUID As Integer? = Nothing) As CacheItem

            Dim result As New CacheItem(TaxReturnID)

            result.ProcName = "usp_GetTaxReturn_FBAR"
            result.RootName = "TaxReturn_FBAR"
            result.RootDisplayName = "TDO"

            Dim compositeUserName As String = Nothing

            ' Activity time is recorded before any early return.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'The main procedures used to publish data to the app layer. 

                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    ' Under row security, a call without WebUID returns at once without querying
                    ' the database; this is the one Finalise call that passes True as its last
                    ' argument.
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID IsNot Nothing Then
                    'On entry to the DAL if WebUID is present then user-data is already populated by awkward 'circular' dependency
                    Dim DBUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not DBUserResult.Success Then
                        ' A failed user lookup returns a failed item carrying the lookup's error
                        ' message, before any cache or database work.
                        result.Finalise(compositeUserName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    ' Reads the first row only, so the user lookup must return at least one row
                    ' when it succeeds.
                    compositeUserName = DBUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Count is read once, so each item present at the start is taken and re-added only
                ' if it has not expired. For example, three items with one expired leave two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Latest expiry first, so the most recently loaded matching entry wins.
                For Each cachedItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            result = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            result = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' MasterData is still Nothing only when no cached item matched.
                If result.MasterData Is Nothing Then

                    ' Tick count becomes the ID that CacheExists looks up.
                    result.CacheItemID = Date.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_FBAR)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_FBAR)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_FBAR)

                    Dim connection As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try
                        ' The hourglass hooks are optional; the null-conditional call does nothing
                        ' when no handler is set.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' An open failure is raised as a general exception, so the catch below
                        ' reports it through Finalise like any other error.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If
                        ' Timeout and procedure name come from the item set up above, and
                        ' SQLParameters supplies new parameter objects for this command.
                        cmd = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Is IsMaxRows and set flag accordingly

                        If dt.Rows.Count > result.MaxRows Then
                            ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows
                            ' becomes True and only the first 500 rows are kept.
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If

                        result.MasterData = dt
                        ' Only a load that reaches this point is cached; a failed load is never
                        ' added to the list.
                        CacheItemList.Add(result)
                        result.Finalise(compositeUserName, start, Nothing, Nothing, Nothing, False)

                    Catch ex2 As SqlException
                        'Lets the caller handle exception. As no data, it string results in failiure at the the app-layer
                        result.Finalise(compositeUserName, start, Nothing, Nothing, ex2, False)

                    Catch ex As Exception
                        'Lets the caller handle exception. As no data, it string results in failiure at the the app-layer
                        result.Finalise(compositeUserName, start, Nothing, ex, Nothing, False)

                    Finally

                        ' The connection and adapter are released whether or not the load
                        ' succeeded.
                        If connection IsNot Nothing Then
                            connection.CloseConn()
                        End If
                        connection.Dispose()
                        da.Dispose()

                    End Try

                    'FAILIURE RETURN
                    If result.Success = False Then
                        ' A failed load returns unfiltered, skipping the max-rows hook and
                        ' ApplyLinq.
                        Return result
                    End If

                End If

                'Given we have result.MasterData one way or another we should have a valid 'root' result to return (albeit 0 data rows)

                If result.IsMaxRows Then
                    ' IsMaxRows is stored on the cached item, so cache hits on a truncated result
                    ' raise this hook too.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                ' The caller receives a filtered copy, and the cached item keeps its full table
                ' for later users.
                Return result.ApplyLinq(WebUID)

            Finally
                'NOTE do not release MouseCursor here. it is automimatically releaed when the 1st form on 'new' thread starts up
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
