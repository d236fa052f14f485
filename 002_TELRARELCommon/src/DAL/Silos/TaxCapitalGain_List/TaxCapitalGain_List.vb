' Fetches capital-gain rows for a tax return through a stored procedure and keeps the filled
' tables in an in-memory cache held by each API instance. Get first drops expired cache items,
' then reuses the freshest cached item whose TaxReturnID matches. Only on a miss does it open a
' connection with the constructor's credentials, fill a DataTable, trim it to the row limit and
' cache it. Timeout, expiry and row limit come from the data layer for this procedure, and
' CacheItem builds the SQL parameter from the request key.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxCapitalGain_List
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; BlockingCollection lets the take-and-re-add
    ''' expiry pass and new additions run without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxCapitalGain_List"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries the id; ids are set from DateTime
            ' ticks when an item is filled.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem
        Dim dataSet As New CacheItem(TaxReturnID)
        dataSet.ProcName = "usp_GetTaxCapitalGain_List"
        dataSet.RootName = "TaxCapitalGain_List"
        dataSet.RootDisplayName = "TaxCapitalGain_List"
        Dim username As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            'Expire cache as required
            For n = 1 To CacheItemList.Count
                ' The loop count is fixed at the start, so each item present is taken once;
                ' unexpired items go back in and expired ones are simply dropped, and with the
                ' default queue ordering re-added items go to the back.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Latest expiry first, so when several items share a TaxReturnID the most recently
            ' cached one is chosen.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                'pick cache
                If item.IsMaxRows Then
                    ' Both branches pick an item only when ExactMatch reports the same
                    ' TaxReturnID, so a truncated result is reused just like a complete one.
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

            ' Runs the procedure when the chosen item holds no data; a picked cache item skips
            ' straight to the max-rows check.
            If dataSet.MasterData Is Nothing Then
                ' Tick-based id that CacheExists looks up later.
                dataSet.CacheItemID = DateTime.Now.Ticks
                dataSet.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcedureNames.usp_GetTaxCapitalGain_List)
                dataSet.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ProcedureNames.usp_GetTaxCapitalGain_List)
                dataSet.MaxRows = RENNONOR.DataLayer.GetMaxRows(ProcedureNames.usp_GetTaxCapitalGain_List)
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
                    ' SQLParameters builds new SqlParameter objects on every read, so the command
                    ' gets its own instances rather than those stored in Parameters, which matters
                    ' because an SqlParameter can belong to only one parameter collection.
                    sqlCommand.Parameters.AddRange(dataSet.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCommand

                    'execute SQL query
                    dataTable.BeginLoadData()
                    sqlDataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    'maxrows
                    Dim countActual% = dataTable.Rows.Count
                    ' A Nothing MaxRows makes this comparison Nothing, which If treats as false,
                    ' so no cut is made. Example: MaxRows 500 with 730 rows fetched keeps the
                    ' first 500 and sets IsMaxRows.
                    If countActual > dataSet.MaxRows Then
                        dataSet.IsMaxRows = True
                        dataTable = dataTable.AsEnumerable.Take(dataSet.MaxRows.Value).CopyToDataTable
                    End If

                    dataSet.MasterData = dataTable

                    'Successfull Execution, add to Cache and return success
                    CacheItemList.Add(dataSet)
                    ' The item is cached only after its data is set, so a failure anywhere before
                    ' this point leaves nothing in the cache; Finalise then records the outcome
                    ' with the start ticks.
                    dataSet.Finalise(username, dbExecuteStarted, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    ' SQL errors and other errors go to different Finalise arguments, and neither
                    ' is rethrown.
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
                If Not dataSet.Success Then Return dataSet
            End If

            'We have a result
            If dataSet.IsMaxRows Then
                ' Called for cache hits as well as fresh fetches whenever the held result was
                ' truncated.
                RENNONOR.HandleDALIsMaxRows?.Invoke(dataSet)
            End If

            Return dataSet
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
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
                CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' A new list holding the same parameters that SQLParameters builds.
    ''' </summary>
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

End Class

Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public PURCHASEDATE As String = "PURCHASEDATE"
    Public PURCHASEPRICE As String = "PURCHASEPRICE"
    Public SALEDATE As String = "SALEDATE"
    Public SALEPRICE As String = "SALEPRICE"
    Public SHARENAME As String = "SHARENAME"
    Public SHAREQTY As String = "SHAREQTY"
    Public TAXCAPITALGAINID As String = "TAXCAPITALGAINID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
    Public USDSALEPRICE As String = "USDSALEPRICE"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public COUNTRYNAME As String = "COUNTRYNAME"
    Public COMPOSITEPURCHASEEXCHANGERATEDATETEXT As String = "COMPOSITEPURCHASEEXCHANGERATEDATETEXT"
    Public COMPOSITESALEEXCHANGERATEDATETEXT As String = "COMPOSITESALEEXCHANGERATEDATETEXT"
End Module

End Namespace
