' Serves TaxReturn_QuestionScreenCount data through an in-memory cache. Get first resolves the
' caller's login name and drops expired entries. It then reuses the newest cached entry for the
' same TaxReturnID, or runs the stored procedure to fill and store a new entry. Finally it returns
' a per-user copy made by CacheItem.ApplyLinq. The BlockingCollection of entries is the state
' shared across calls on one API instance.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_QuestionScreenCount
Public Class API

#Region "Class Level Variables"
    ''' <summary>
    ''' Supplies server, database, user name and password each time Get opens a connection on a
    ''' cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
#End Region

    ''' <summary>
    ''' Entries stay here until a later Get finds them past their ExpiryDateTime. They hold
    ''' unfiltered rows; on success Get hands out ApplyLinq copies instead.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_QuestionScreenCount"

    Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry carries the ID; no match and duplicate IDs both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Both arguments are optional; a Nothing TaxReturnID is still matched against cached entries
    ''' and sent as the parameter value.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim cachedItem As New CacheItem(TaxReturnID)
        cachedItem.ProcName = "usp_GetTaxReturn_QuestionScreenCount"
        cachedItem.RootName = "TaxReturn_QuestionScreenCount"
        cachedItem.RootDisplayName = "TDO"
        Dim loginID As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'This should not happen as any user must have scope	
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' Row security is on but no user was given, so the item is finalised and returned
                ' without running the query.
                cachedItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cachedItem
            End If

            If WebUID.HasValue Then
                Dim userLookup As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userLookup.Success Then
                    cachedItem.Finalise(loginID, Nothing, userLookup.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cachedItem
                End If
                ' The login name comes from the first row of the user lookup and is passed to
                ' every later Finalise call.
                loginID = userLookup.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Purge anything that has expired from cache	
            For n = 1 To CacheItemList.Count
                ' BlockingCollection cannot remove a chosen item, so each entry is taken and
                ' re-added only if unexpired. The loop bound is read once at the start, so each
                ' entry is visited once when no other thread changes the list.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' start with the most recent first	
            For Each candidate In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Both branches apply the same TaxReturnID test, so truncated and complete entries
                ' are reused alike, and the newest match wins.
                If candidate.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(candidate.TaxReturnID, TaxReturnID) Then
                        cachedItem = candidate
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(candidate.TaxReturnID, TaxReturnID) Then
                        cachedItem = candidate
                        Exit For
                    End If
                End If
            Next

            ' The item built at the top of Get has no MasterData, while a reused entry had it set
            ' when loaded, so this is the cache-miss test.
            If cachedItem.MasterData Is Nothing Then
                ' The current time's tick count becomes the entry ID that CacheExists looks up.
                cachedItem.CacheItemID = DateTime.Now.Ticks
                cachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(DAL.Framework.CacheNames.TaxReturn_QuestionScreenCount)
                cachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(DAL.Framework.CacheNames.TaxReturn_QuestionScreenCount)
                cachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(DAL.Framework.CacheNames.TaxReturn_QuestionScreenCount)

                Dim cn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim sda As New SqlClient.SqlDataAdapter
                Dim sdt As New DataTable
                Dim startTime As Long = DateTime.Now.Ticks
                cachedItem.Parameters = cachedItem.SQLParameters

                Try
                    ' Shown only on the query path; the outer Finally hides it on every return.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    'open connection	
                    If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(cn.ConnectionError)
                    'set-up command	
                    cmd = New SqlClient.SqlCommand
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = cachedItem.QueryTimeout
                    cmd.CommandText = cachedItem.ProcName
                    cmd.Parameters.AddRange(cachedItem.SQLParameters.ToArray)
                    'run query	
                    sda.SelectCommand = cmd
                    sdt.BeginLoadData()
                    sda.Fill(sdt)
                    sdt.EndLoadData()

                    'process results	
                    Dim rowCount As Integer = sdt.Rows.Count
                    ' Keeps at most MaxRows rows and flags the cut. For example, MaxRows 500 with
                    ' 620 rows keeps the first 500. If MaxRows is Nothing, the comparison yields
                    ' Nothing, which If treats as False, so no rows are cut.
                    If rowCount > cachedItem.MaxRows Then
                        cachedItem.IsMaxRows = True
                        sdt = sdt.AsEnumerable.Take(cachedItem.MaxRows.Value).CopyToDataTable
                    End If

                    ' The possibly truncated full result is stored and cached before Finalise;
                    ' ApplyLinq filters it per user later.
                    cachedItem.MasterData = sdt

                    'manage cache	
                    CacheItemList.Add(cachedItem)

                    'close	
                    cachedItem.Finalise(loginID, startTime, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlClient.SqlException
                    ' SQL errors and other errors are passed to Finalise in different argument
                    ' positions.
                    cachedItem.Finalise(loginID, startTime, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    cachedItem.Finalise(loginID, startTime, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on both success and failure, so the connection and adapter are released
                    ' before Success is checked.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    sda.Dispose()
                End Try
                ' A failed load is returned as is, without the row-security filter.
                If Not cachedItem.Success Then Return cachedItem
            End If
            ' Raised for both freshly loaded and reused truncated entries, before any filtering.
            If cachedItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cachedItem)
            ' ApplyLinq returns a new item with its own table, so per-user filtering never alters
            ' the cached rows.
            Return cachedItem.ApplyLinq(WebUID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
