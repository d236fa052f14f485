' Serves expense category tables from an in-memory cache held by each instance, and falls back to
' the usp_GetExpenseCategory stored procedure when the cache has no match. Get first drops expired
' items from CacheItemList. It then looks for an item whose ExpenseCategoryID exactly matches the
' request, and queries SQL only when none is found. A freshly filled item is added to the list
' before Finalise records the outcome, and CacheExists lets callers test by CacheItemID whether an
' item is still held. Row capping, hourglass callbacks and the activity timestamp all go through
' the shared RENNONOR object.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ExpenseCategory
Public Class API
#Region "Private constants"
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

    ''' <summary>
    ''' Thread-safe collection of cached results shared by every call on this instance; items leave
    ''' it only through the expiry sweep in Get.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ExpenseCategory"

    ''' <summary>
    ''' Synchronously checks whether an item exist in the cache of this silo for a specific ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one item carries the ID; IDs come from DateTime.Now.Ticks at
            ' query time, so an item already swept out as expired gives False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "Public methods"
    ''' <summary>
    ''' Executes the usp_GetExpenseCategory stored procedure to get a DataTable from SQL.
    ''' Caches the resulting DataTable in CacheItem.MasterData.
    ''' </summary>
    Public Function [Get](Optional ExpenseCategoryID As Integer? = Nothing) As CacheItem

        Dim result As New CacheItem(ExpenseCategoryID) With {
            .ProcName = "usp_GetExpenseCategory",
            .RootName = "ExpenseCategory",
            .RootDisplayName = "ExpenseCategory"
        }
        Dim compositeUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now ' for the latest web request from this RENNONOR instance
        Try

            'Expire all cache items for this silo with and expiry date earlier than now.
            '-----------------------------------------------------------------
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Attempt to find a fresh and matching cache item.
            '-----------------------------------------------------------------
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cachedItem.ExpenseCategoryID, ExpenseCategoryID) Then
                        Continue For
                    End If
                    result = cachedItem
                    Exit For
                End If
                If GeneralHelpers.ExactMatch(cachedItem.ExpenseCategoryID, ExpenseCategoryID) Then
                    result = cachedItem
                    Exit For
                End If
            Next

            'Execute the stored procedure if required.
            '-----------------------------------------------------------------
            If result.MasterData Is Nothing Then
                ' This tick value becomes the ID that CacheExists looks up.
                result.CacheItemID = DateTime.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExpenseCategory)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExpenseCategory)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExpenseCategory)
                Dim dbConnection As New Connection
                Dim sqlCmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim resultTable As New DataTable

                ' Start time passed to every Finalise call below.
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
                    ' Example: with MaxRows 500 and 620 rows returned, only the first 500 rows are
                    ' kept and IsMaxRows is set, which later fires HandleDALIsMaxRows.
                    If actualRowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(CInt(result.MaxRows)).CopyToDataTable
                    End If
                    result.MasterData = resultTable
                    ' Added before Finalise and after the fill, so a failed connection or fill
                    ' never reaches the cache.
                    CacheItemList.Add(result)

                    result.Finalise(compositeUserName, thisRun)
                Catch ex As SqlException
                    ' SqlException and other exceptions go to different Finalise argument
                    ' positions; neither is rethrown, and the failure is reported through the
                    ' returned item.
                    result.Finalise(compositeUserName, thisRun, , , ex)
                Catch ex As Exception
                    result.Finalise(compositeUserName, thisRun, , ex)
                Finally
                    ' Runs on success and on failure, so the connection and adapter are released
                    ' even after an exception.
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                    dataAdapter.Dispose()
                End Try
                ' A failed item is returned as it is, and the max-rows callback is skipped.
                If Not result.Success Then Return result

            End If

            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            Return result

        Finally
            ' Runs on every exit, including cache hits where ShowDALHourGlass was never called.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
