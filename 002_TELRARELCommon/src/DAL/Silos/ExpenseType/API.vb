' Serves expense type tables from an instance cache backed by the usp_GetExpenseType stored
' procedure, with optional per-user security. Get first enforces row security and, when a WebUID
' is given, resolves a composite user name through the DBUser_DALSecurity silo. It then sweeps
' expired items, searches the cache, and queries SQL on a miss. Finally it passes the chosen item
' through CacheItem.ApplyLinq. Because ApplyLinq filters rows by ExpenseTypeID and
' IsAllTaxSelfEmployment, a table cached for all types can serve a request for a single type.
Option Strict On
Option Explicit On

Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ExpenseType
Public Class API
#Region "Private constants"
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ExpenseType"

    ''' <summary>
    ''' Synchronously checks whether an item exist in the cache of this silo for a specific ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one item carries this tick-based ID; an item already swept
            ' out as expired gives False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "Public methods"
    ''' <summary>
    ''' Executes the usp_GetExpenseType stored procedure to get a DataTable from SQL.
    ''' Caches the resulting DataTable in CacheItem.MasterData.
    ''' </summary>
    Public Function [Get](Optional ExpenseTypeID As Integer? = Nothing, Optional ExpenseCategoryID As Integer? = Nothing, Optional IsAllTaxSelfEmployment As Boolean = False, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim result As New CacheItem(ExpenseTypeID, ExpenseCategoryID, IsAllTaxSelfEmployment) With {
           .ProcName = "usp_GetExpenseType",
           .RootName = "ExpenseType",
           .RootDisplayName = "ExpenseType"
        }
        Dim compositeUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now ' for the latest web request from this RENNONOR instance
        Try
            ' With row security on, a call without a WebUID is finalised and returned before the
            ' cache or the database is touched.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                result.Finalise(Nothing,,, Nothing,, True)
                Return result
            End If

            If WebUID IsNot Nothing Then

                ' The lookup goes through another silo's Get; on failure its ExtendedErrorMessage
                ' is copied onto this result and the call ends.
                Dim security As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not security.Success Then
                    result.Finalise(compositeUserName,, security.ExtendedErrorMessage)
                    Return result
                End If
                ' Reads the first security row; the name found here is passed to every Finalise
                ' call below.
                compositeUserName = security.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If

            'Expire all cache items for this silo with and expiry date earlier than now.
            '-----------------------------------------------------------------
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Attempt to find a fresh and matching cache item.
            '-----------------------------------------------------------------
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A capped table may be missing rows, so it is reused only when all three keys
                ' match exactly.
                If cachedItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cachedItem.ExpenseTypeID, ExpenseTypeID) OrElse Not GeneralHelpers.ExactMatch(cachedItem.ExpenseCategoryID, ExpenseCategoryID) OrElse Not GeneralHelpers.ExactMatch(cachedItem.IsAllTaxSelfEmployment, IsAllTaxSelfEmployment) Then
                        Continue For
                    End If
                    result = cachedItem
                    Exit For
                End If
                ' An uncapped item matches in three cases combined: it was fetched for all types
                ' (ExpenseTypeID Nothing) or for the same type, it has the same category, and it
                ' was not limited to all-tax self-employment rows unless the request is too.
                ' Example: an item cached for type Nothing, category 3, flag False serves a
                ' request for type 7, category 3, flag True, and ApplyLinq then narrows its rows.
                If cachedItem.ExpenseTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.ExpenseTypeID, ExpenseTypeID) Then
                    If GeneralHelpers.ExactMatch(cachedItem.ExpenseCategoryID, ExpenseCategoryID) AndAlso (Not cachedItem.IsAllTaxSelfEmployment OrElse cachedItem.IsAllTaxSelfEmployment = IsAllTaxSelfEmployment) Then
                        result = cachedItem
                        Exit For
                    End If
                End If
            Next

            'Execute the stored procedure if required.
            '-----------------------------------------------------------------
            If result.MasterData Is Nothing Then
                result.CacheItemID = DateTime.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExpenseType)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExpenseType)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExpenseType)
                Dim dbConnection As New Connection
                Dim sqlCmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim resultTable As New DataTable

                Dim thisRun As Long = DateTime.Now.Ticks
                result.Parameters = result.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If
                    sqlCmd = New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }
                    sqlCmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = sqlCmd
                    resultTable.BeginLoadData()
                    dataAdapter.Fill(resultTable)
                    resultTable.EndLoadData()
                    Dim actualRowCount As Integer = resultTable.Rows.Count
                    ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
                    ' IsMaxRows is set.
                    If actualRowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(CInt(result.MaxRows)).CopyToDataTable
                    End If
                    result.MasterData = resultTable
                    ' Cached before Finalise and after the fill, so a failed open or fill is never
                    ' cached.
                    CacheItemList.Add(result)

                    result.Finalise(compositeUserName, thisRun)
                Catch ex As SqlException
                    result.Finalise(compositeUserName, thisRun, , , ex)
                Catch ex As Exception
                    result.Finalise(compositeUserName, thisRun, , ex)
                Finally
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                    dataAdapter.Dispose()
                End Try
                ' A failed item is returned unfiltered, and the max-rows callback is skipped.
                If Not result.Success Then Return result

            End If

            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            Dim linqResult As CacheItem
            ' On success the caller gets a new item whose MasterData is a new table built by
            ' ApplyLinq, not the cached table itself.
            linqResult = result.ApplyLinq(ExpenseTypeID, IsAllTaxSelfEmployment)
            Return linqResult

        Finally
            ' Runs on every exit, including early security returns and cache hits.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
