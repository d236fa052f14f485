' Reads and saves a tax return's other-info data through stored procedures and keeps fetched
' results in a per-instance cache. Get applies row security, resolves the caller's user name and
' purges expired cache entries. It then reuses the matching entry with the latest expiry, or runs
' the query and caches a possibly truncated result. It hands back ApplyLinq's copy of the entry.
' Save checks user, role and row security, and it can read the current values through the data
' layer's Get to build a change log. It then runs the save procedure, reads back the ID, expires
' related caches and writes the log. Both methods update RENNONOR.LastActivityDateTime and show
' and hide the hourglass through RENNONOR callbacks.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_OtherInfo
Public Class API
    ''' <summary>
    ''' Every connection that Get and Save open uses these credentials.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Shared by all calls on this instance; BlockingCollection lets Get take and re-add items
    ''' while other calls may be doing the same.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_OtherInfo"
    ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID; if none or two or more have it,
            ' the result is False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing,
                          Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        ' Starts as an uncached item with no MasterData; it is replaced only if the cache holds a
        ' match.
        Dim item As New CacheItem(TaxReturnID)
        item.ProcName = "usp_GetTaxReturn_OtherInfo"
        item.RootName = "TaxReturn_OtherInfo"
        item.RootDisplayName = "TDO"

        Dim CompositeUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' With row security on, a call without a WebUID gets no data. The item is finalised
            ' with its last argument True and returned before any query runs.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return item

            End If


            If WebUID.HasValue Then
                Dim userSecurityCI = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userSecurityCI.Success Then
                    ' If the user lookup fails, its message is returned on the item and nothing is
                    ' queried.
                    item.Finalise(CompositeUserName, Nothing, userSecurityCI.ExtendedErrorMessage, Nothing, Nothing)
                    Return item
                End If
                CompositeUserName = userSecurityCI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'purge all expired items (all rows) from cache & reset CacheItem if an unexpired cache item found corresponding to param list
            For n = 1 To CacheItemList.Count
                ' Each pass takes one item and adds it back only if it has not expired. The loop
                ' runs as many times as the count at the start, so each item is taken once and
                ' expired ones drop out.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'sort list with furthest in future at the beginning
            For Each cachedItem In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                ' Truncated or not, a cached item is reused only when its TaxReturnID exactly
                ' matches. Because of the descending sort, the match that expires last wins.
                If cachedItem.IsMaxRows Then
                    If ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        item = cachedItem
                        Exit For
                    End If
                Else
                    If ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        item = cachedItem
                        Exit For
                    End If
                End If
            Next


            ' MasterData is still Nothing only when no cached item was found, so only then is the
            ' database queried.
            If item.MasterData Is Nothing Then
                ' The current tick count makes the cache ID, which CacheExists looks up.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_OtherInfo)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_OtherInfo)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_OtherInfo)

                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                ' Start tick count, passed to Finalise with the result.
                Dim sw As Long = Date.Now.Ticks

                item.Parameters = item.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.Username,
                                        _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand()
                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = item.QueryTimeout
                        .CommandText = item.ProcName
                        .Parameters.AddRange(item.SQLParameters.ToArray)
                    End With

                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                    ' only the first 500 rows are kept and cached.
                    If dt.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                    End If

                    item.MasterData = dt

                    ' An item enters the cache only after a successful fill, so failed queries are
                    ' never cached.
                    CacheItemList.Add(item)
                    item.Finalise(CompositeUserName, sw, Nothing, Nothing, Nothing)

                Catch ex As SqlException
                    ' SQL errors and other errors go to different Finalise arguments.
                    item.Finalise(CompositeUserName, sw, Nothing, Nothing, ex)
                Catch ex As Exception
                    item.Finalise(CompositeUserName, sw, Nothing, ex, Nothing)
                Finally
                    ' Runs on success and on failure, so the connection is closed and disposed and
                    ' the adapter is disposed either way.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed query returns the unfiltered item directly, skipping the max-rows
                ' handler and ApplyLinq.
                If Not item.Success Then
                    Return item
                End If

            End If

            ' Runs for fresh and cached truncated items alike, so the handler hears about
            ' truncation on every read.
            If item.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' The caller gets a filtered copy, so the cached item keeps its full, unfiltered rows
            ' for other users.
            Return item.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit, including early returns made before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' A null TaxReturnID means an insert (EditMode False); otherwise the row is updated. On
    ''' success, ReturnValue holds the ID from the procedure.
    ''' </summary>
    Public Function Save(ByVal TaxReturnID As Integer?,
                          ByVal OtherInfoYNAnswerID As Integer?,
                          ByVal OtherInfoText As String,
                          ByVal OtherFileYNAnswerID As Integer?,
                          Optional ByVal WebUID As Integer? = Nothing,
                         Optional ByVal ClientID As Integer? = Nothing) As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim CompositeUserName As String = Nothing
        Dim EditMode As Boolean = TaxReturnID.HasValue
        ' Starts from the global setting; a WebUID caller's own HASCHANGELOG replaces it below.
        Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' InputOutput so the procedure can send back the new ID after an insert.
            params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            params.Add(ParameterHelper.CreateParameter("OtherInfoYNAnswerID", SqlDbType.Int, ParameterDirection.Input, OtherInfoYNAnswerID))
            params.Add(ParameterHelper.CreateParameter("OtherInfoText", SqlDbType.VarChar, ParameterDirection.Input, OtherInfoText))
            params.Add(ParameterHelper.CreateParameter("OtherFileYNAnswerID", SqlDbType.Int, ParameterDirection.Input, OtherFileYNAnswerID))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim procResult As New Framework.ProcResult With {
                .ProcName = "usp_SaveTaxReturn_OtherInfo",
                .RootName = "TaxReturn_OtherInfo",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.SAVE
            }
            ' The same gate as in Get: with row security on, a save without a WebUID is refused
            ' before any check or write.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return procResult
            End If

            If WebUID.HasValue Then
                Dim userSecurityCI = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userSecurityCI.Success Then
                    procResult.Finalise(CompositeUserName, Nothing, userSecurityCI.ExtendedErrorMessage, Nothing, Nothing)
                    Return procResult
                End If
                CompositeUserName = userSecurityCI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                HasChangeLog = userSecurityCI.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' Asks whether the user's role has full access for id 561; an empty result means
                ' no role permission.
                Dim secCI = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userSecurityCI.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                If Not secCI.Success Then
                    procResult.Finalise(CompositeUserName, Nothing, secCI.ExtendedErrorMessage, Nothing, Nothing)
                    Return procResult
                End If

                If secCI.Data.IsEmpty Then
                    procResult.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing)
                    Return procResult
                End If

                ' Row security is checked against the ClientID passed in; an empty result blocks
                ' the save.
                secCI = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                If Not secCI.Success Then
                    procResult.Finalise(CompositeUserName, Nothing, secCI.ExtendedErrorMessage, Nothing, Nothing)
                    Return procResult
                End If

                If secCI.Data.IsEmpty Then
                    procResult.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing)
                    Return procResult
                End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Built in every case, but it is filled only when change logging is on; HasChanges
            ' decides whether a log entry is written later.
            Dim cl As New Helpers.ChangeLogHelper(EditMode)
            Dim dcCI As CacheItem = Nothing
            Dim ParentRowID As Integer? = Nothing
            Dim ParentRowName As String = Nothing


            Dim hist_TaxReturnID As Integer? = Nothing
            Dim hist_OtherInfoYNAnswerID As Integer? = Nothing
            Dim hist_OtherInfoText As String = Nothing
            Dim hist_OtherFileYNAnswerID As Integer? = Nothing

            If HasChangeLog Then

                If EditMode Then
                    ' Reads the current row through the data layer's Get before saving, so the old
                    ' values are still there to compare with.
                    dcCI = RENNONOR.DataLayer.TaxReturn_OtherInfo.Get(TaxReturnID, WebUID)
                    If Not dcCI.Success Then
                        procResult.Finalise(Nothing, Nothing, dcCI.ExtendedErrorMessage, Nothing, Nothing)
                        Return procResult
                    End If
                    ' If no current row is found, every hist value stays Nothing, so each field
                    ' compares against null.
                    If dcCI.Data.IsNotEmpty Then
                        hist_TaxReturnID = dcCI.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        hist_OtherInfoYNAnswerID = dcCI.Data.Rows(0).Field(Of Integer?)(Fields.OTHERINFOYNANSWERID)
                        hist_OtherInfoText = dcCI.Data.Rows(0).Field(Of String)(Fields.OTHERINFOTEXT)
                        hist_OtherFileYNAnswerID = dcCI.Data.Rows(0).Field(Of Integer?)(Fields.OTHERFILEYNANSWERID)
                    End If
                End If

                cl.Compare(Of Integer?)("TaxReturnID",
                                        TaxReturnID,
                                        hist_TaxReturnID)
                ' The two extra arguments turn both Y/N answer IDs into their answer names, so the
                ' log shows readable values instead of IDs.
                cl.Compare(Of Integer?)("Any Other Info?",
                                        OtherInfoYNAnswerID,
                                        hist_OtherInfoYNAnswerID,
                                        If(OtherInfoYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, OtherInfoYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                        If(hist_OtherInfoYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, hist_OtherInfoYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing))
                cl.Compare(Of String)("Other Info",
                                        OtherInfoText,
                                        hist_OtherInfoText)
                cl.Compare(Of Integer?)("Other File?",
                                        OtherFileYNAnswerID,
                                        hist_OtherFileYNAnswerID,
                                        If(OtherFileYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, OtherFileYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                        If(hist_OtherFileYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, hist_OtherFileYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing))

            End If

            Dim conn As New Framework.Connection
            Dim sw As Long = Date.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.Username,
                                     _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                Dim cmd As New SqlCommand
                With cmd
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_OtherInfo)
                    .CommandText = procResult.ProcName
                    .Parameters.AddRange(params.ToArray)
                    .ExecuteNonQuery()
                    ' A null output means the procedure produced no ID; the exception sends the
                    ' result to the Exception branch below.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    End If
                    'Update procresult to return the ID value
                    procResult.ReturnValue = cmd.Parameters("@TaxReturnID").Value
                End With

                ' Only outside web mode is a cache-expiry record saved for this procedure.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_OtherInfo)
                End If

                procResult.Finalise(CompositeUserName, sw, Nothing, Nothing, Nothing)

            Catch ex As SqlException
                procResult.Finalise(CompositeUserName, sw, Nothing, Nothing, ex, Nothing)
            Catch ex As Exception
                procResult.Finalise(CompositeUserName, sw, Nothing, ex, Nothing, Nothing)
            Finally

                ' Related caches are expired whether the save succeeded or failed.
                CacheExpiry.ExpireSaveRelatedCache()

                ' Writes a log entry only for a successful save that changed something. It
                ' re-reads the saved row to get TAXRETURNFULLNAME and passes action 2 for an edit
                ' or 1 for an insert.
                If HasChangeLog AndAlso procResult.Success AndAlso cl.HasChanges Then
                    Dim dc = RENNONOR.DataLayer.TaxReturn_OtherInfo.Get(procResult.ReturnValue, WebUID)
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(EditMode, 2, 1), cl.ChangeText, procResult.ReturnValue, dc.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                                  ParentRowID, ParentRowName, Constants.Enums.DBChangeLogKey.TaxReturn_OtherInfo, WebUID)
                End If
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return procResult
        Finally
            ' Hides the hourglass on every exit, including the permission failures returned before
            ' it was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
