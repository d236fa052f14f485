' Fetches the simple capital-gain list for a tax return through a stored procedure, caches the
' filled table per API instance keyed only by TaxReturnID, and filters rows per web user on the
' way out. Get first enforces row security: without a WebUID it stops when row security is on, and
' with one it loads the user's security record to get a user name. It then expires, searches and
' fills the cache, trimming to the row limit. Finally it hands the chosen item to ApplyLinq, which
' returns a new CacheItem holding only the rows that user's clients allow.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports DALHelpers = TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxCapitalGain_SimpleList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials


    ''' <summary>
    ''' Holds unfiltered tables shared by all users; per-user filtering happens on each call in
    ''' ApplyLinq and never touches the cached tables.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxCapitalGain_SimpleList"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries the tick-based id.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim dataSet As New CacheItem(TaxReturnID)
        dataSet.ProcName = "usp_GetTaxCapitalGain_SimpleList"
        dataSet.RootName = "TaxCapitalGain_SimpleList"
        dataSet.RootDisplayName = "TaxCapitalGain_SimpleList"
        Dim username As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' With row security on, a call without WebUID returns at once with no query, passing
            ' True as the last Finalise flag, which no other call here does.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                dataSet.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return dataSet
            End If

            If WebUID.HasValue Then
                Dim dataSet_UserSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' A failed security lookup ends the call with that lookup's extended error
                ' message.
                If Not dataSet_UserSecurity.Success Then
                    dataSet.Finalise(username, Nothing, dataSet_UserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return dataSet
                End If
                ' Reads the first row, so a successful lookup must return at least one row; the
                ' name is then passed to every later Finalise call.
                username = dataSet_UserSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'Expire cache as required
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each item present at the start is taken once; only unexpired ones are re-added.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Latest expiry wins; WebUID plays no part in the match, so different users share one
            ' cached table.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                'pick cache
                If item.IsMaxRows Then
                    ' Truncated and complete items are picked by the same TaxReturnID test.
                    If Not ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        Continue For
                    Else
                        dataSet = item
                        Exit For
                    End If
                Else
                    If ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        dataSet = item
                        Exit For
                    End If
                End If
            Next

            If dataSet.MasterData Is Nothing Then
                ' Tick-based id that CacheExists looks up later.
                dataSet.CacheItemID = DateTime.Now.Ticks
                dataSet.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcedureNames.usp_GetTaxCapitalGain_SimpleList)
                dataSet.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ProcedureNames.usp_GetTaxCapitalGain_SimpleList)
                dataSet.MaxRows = RENNONOR.DataLayer.GetMaxRows(ProcedureNames.usp_GetTaxCapitalGain_SimpleList)
                Dim dbConnection = New Connection
                Dim sqlCommand As SqlCommand
                Dim sqlDataAdapter = New SqlDataAdapter
                Dim dataTable = New DataTable
                Dim dbExecuteStarted = DateTime.Now.Ticks

                dataSet.Parameters = dataSet.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    'Open database connection
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    'Setup SQL Command
                    sqlCommand = New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = dataSet.QueryTimeout,
                        .CommandText = dataSet.ProcName
                    }
                    ' SQLParameters builds fresh SqlParameter objects, so the command does not
                    ' share instances with Parameters; an SqlParameter can belong to only one
                    ' collection.
                    sqlCommand.Parameters.AddRange(dataSet.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCommand

                    'execute SQL query
                    dataTable.BeginLoadData()
                    sqlDataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    'maxrows
                    Dim countActual% = dataTable.Rows.Count
                    ' A Nothing MaxRows makes this comparison Nothing, treated as false, so
                    ' nothing is cut. Example: MaxRows 200 with 350 rows keeps the first 200 and
                    ' sets IsMaxRows.
                    If countActual > dataSet.MaxRows Then
                        dataSet.IsMaxRows = True
                        dataTable = dataTable.AsEnumerable.Take(dataSet.MaxRows.Value).CopyToDataTable
                    End If

                    dataSet.MasterData = dataTable

                    'Successfull Execution, add to Cache and return success
                    CacheItemList.Add(dataSet)
                    ' Caching happens only after the table is set, so a failed fill is never
                    ' cached.
                    dataSet.Finalise(username, dbExecuteStarted, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    dataSet.Finalise(username, dbExecuteStarted, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    dataSet.Finalise(username, dbExecuteStarted, Nothing, ex, Nothing, False)
                Finally
                    'Close database connection
                    If dbConnection IsNot Nothing Then
                        dbConnection.CloseConn()
                    End If
                    dbConnection.Dispose()
                    sqlDataAdapter.Dispose()
                End Try
                ' Failed fetches return here, skipping both the max-rows handler and ApplyLinq.
                If Not dataSet.Success Then Return dataSet
            End If

            'We have a result
            If dataSet.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(dataSet)
            End If

            ' Returns a filtered copy, so callers never hold the cached item itself.
            Return dataSet.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit, including the early security returns and cache hits.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class  'API

Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
    Public Property TaxReturnID As Integer?

    ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                DALHelpers.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim linqParams = New List(Of SqlParameter)
            linqParams.AddRange(SQLParameters)
            Return linqParams
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Copies the cache metadata into a new CacheItem so that the cached item and its MasterData
    ''' are left as they are by per-user filtering.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim dataSet As New CacheItem(TaxReturnID)
        dataSet.CacheItemID = CacheItemID
        dataSet.CacheExpiryMins = CacheExpiryMins
        dataSet.ExpiryDateTime = ExpiryDateTime
        dataSet.ProcName = ProcName
        dataSet.RootName = RootName
        dataSet.RootDisplayName = RootDisplayName
        dataSet.IsMaxRows = IsMaxRows

        Dim userClients As New List(Of Integer?)

        ' userClients gets the distinct CLIENTID values from the user's RowSecurity rows; without
        ' a WebUID it stays empty and is not used.
        If WebUID.HasValue Then
            'Determine WebUsers ClientIDs
            userClients = DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        'Filter for RowSecurityKey
        If WebUID.HasValue Then
            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                ' Rows with no CLIENTID are always kept, and rows with one are kept only if it is
                ' in userClients. Example: userClients {12, 40} and rows with CLIENTID 12, 33 and
                ' none keeps the 12 row and the row with no client.
                filteredRows = MasterData.AsEnumerable.
                    Where(Function(row)
                              If WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue Then Return userClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                              Return True
                          End Function
                         ).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxCapitalGain_SimpleList", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no row survives, Clone supplies
            ' an empty table with the same columns.
            If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                dataSet.MasterData = filteredRows.CopyToDataTable
            Else
                dataSet.MasterData = MasterData.Clone
            End If
        Else
            ' Without WebUID every row is returned, as a separate copy of the cached table.
            dataSet.MasterData = MasterData.Copy
        End If

        Return dataSet
    End Function

End Class

''' <summary>
''' Column names of the result rows; CLIENTID is the column ApplyLinq filters on.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public TAXCAPITALGAINFULLNAME As String = "TAXCAPITALGAINFULLNAME"
    Public TAXCAPITALGAINID As String = "TAXCAPITALGAINID"
    Public TAXRETURNID As String = "TAXRETURNID"
End Module

End Namespace
