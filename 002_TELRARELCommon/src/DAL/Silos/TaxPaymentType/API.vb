' Serves TaxPaymentType rows from the usp_GetTaxPaymentType stored procedure through an in-memory
' list of CacheItem results held by each API instance. Get resolves the caller's username when a
' WebUID is given, drops expired entries, then reuses the newest matching cached item. Only on a
' miss does it open a connection with the stored credentials, run the procedure, cap the row count
' and add the result to the cache. A successful call passes the chosen item through
' CacheItem.ApplyLinq, so the caller gets a new item with copied rows rather than the cached
' entry.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxPaymentType
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPaymentType"
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one entry has this id; duplicate ids make it False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](
            Optional ByVal TaxPaymentTypeID As System.Nullable(Of Integer) = Nothing,
            Optional ByVal WebUID As System.Nullable(Of Integer) = Nothing
        ) As CacheItem
        Dim CurrentItem As New CacheItem(TaxPaymentTypeID)
        With CurrentItem
            .ProcName = "usp_GetTaxPaymentType"
            .RootName = "TaxPaymentType"
            .RootDisplayName = "TaxPaymentType"
        End With
        Dim Username As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Under row security, a call without a WebUID gets a finalised item back and no query
            ' is run.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                CurrentItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return CurrentItem
            End If
            If WebUID IsNot Nothing Then
                Dim UserInfoItem As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If UserInfoItem.Success = False Then
                    CurrentItem.Finalise(Username, Nothing, UserInfoItem.ExtendedErrorMessage, Nothing, Nothing, Nothing)
                    Return CurrentItem
                Else
                    Username = UserInfoItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If
            ' Count is read once, so each entry present at the start is taken off once and
            ' re-added only if it has not expired; this rotation removes expired items from the
            ' queue-backed collection.
            For n = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
            Next
            ' The entry with the latest expiry wins. A truncated (IsMaxRows) entry is reused only
            ' for the same ID, because its rows may leave others out. An untruncated entry with no
            ' ID holds the full set and serves any ID: a request for ID 3 reuses it, and ApplyLinq
            ' then keeps only ID 3's rows.
            For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxPaymentTypeID, TaxPaymentTypeID) Then
                        CurrentItem = item
                        Exit For
                    End If
                Else
                    If item.TaxPaymentTypeID Is Nothing OrElse
                        GeneralHelpers.ExactMatch(item.TaxPaymentTypeID, TaxPaymentTypeID) Then
                        CurrentItem = item
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only when the search above found no reusable entry.
            If CurrentItem.MasterData Is Nothing Then
                ' The tick count becomes the id that CacheExists looks up.
                CurrentItem.CacheItemID = DateTime.Now.Ticks
                CurrentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPaymentType) 'Uses the SP ID
                CurrentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPaymentType) 'Uses the SP ID
                CurrentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPaymentType) 'Uses the SP ID
                Dim dbConn As New Connection
                Dim Cmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                Dim SysStart As Long = DateTime.Now.Ticks
                CurrentItem.Parameters = CurrentItem.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw (New Exception(dbConn.ConnectionError))
                    End If
                    Cmd = New SqlCommand
                    Cmd.Connection = dbConn.Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    Cmd.CommandTimeout = CurrentItem.QueryTimeout
                    Cmd.CommandText = CurrentItem.ProcName
                    Cmd.Parameters.AddRange(CurrentItem.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = Cmd
                    dataTable.BeginLoadData()
                    dataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()
                    ' Example: with MaxRows 500 and 620 rows returned, the first 500 rows are kept
                    ' and IsMaxRows is set, which limits later reuse in the search loop.
                    If dataTable.Rows.Count > CurrentItem.MaxRows Then
                        CurrentItem.IsMaxRows = True
                        dataTable = dataTable.AsEnumerable.Take(CurrentItem.MaxRows).CopyToDataTable
                    End If
                    CurrentItem.MasterData = dataTable
                    ' The item is added before Finalise, so the cache holds the same object that
                    ' is finalised next.
                    Me.CacheItemList.Add(CurrentItem)
                    CurrentItem.Finalise(Username, SysStart, Nothing, Nothing, Nothing, Nothing)
                Catch sqle As SqlException
                    CurrentItem.Finalise(Username, SysStart, Nothing, Nothing, sqle, Nothing)
                Catch ex As Exception
                    CurrentItem.Finalise(Username, SysStart, Nothing, ex, Nothing, Nothing)
                Finally
                    If dbConn IsNot Nothing Then
                        dbConn.CloseConn()
                    End If

                    dbConn.Dispose()
                    dataAdapter.Dispose()
                End Try
                ' An exception thrown before the Add above leaves the cache unchanged, and the
                ' item is returned unfiltered with its error state.
                If Not CurrentItem.Success Then
                    Return CurrentItem
                End If
            End If

            If CurrentItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(CurrentItem)
            End If

            Return CurrentItem.ApplyLinq(TaxPaymentTypeID)
        Finally
            ' This runs on every exit path, including cache hits and early returns where the
            ' hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
