' Reads and saves the TaxReturn_USUnemploymentBenefit record through two stored procedures. Get
' keeps each successful read in an in-memory list owned by the API instance. It drops expired
' entries, reuses the newest matching one and otherwise runs the query. It then returns a copy
' filtered by ApplyLinq for the calling WebUID. Save first checks the user, role permission and
' row security. It can record before and after values in a change log, and it always expires
' save-related cache entries. Both methods show the DAL hourglass and hide it on every exit.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxReturn_USUnemploymentBenefit

    Public Class API

        ''' <summary>
        ''' Supplies server, database and login for each connection that Get and Save open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Thread-safe store shared by every Get on this instance; entries are only added after a
        ''' successful query.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_USUnemploymentBenefit"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached entry has this CacheItemID; no match and duplicate IDs
        ''' both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(TaxReturnID)
            result.ProcName = "usp_GetTaxReturn_USUnemploymentBenefit"
            result.RootName = "TaxReturn_USUnemploymentBenefit"
            result.RootDisplayName = "TDO"
            Dim username As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' With row security on, a call without a WebUID ends here without touching the
                ' database or the cache.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If
                If WebUID.HasValue Then
                    ' Looks up the user to get the composite username passed to Finalise. On
                    ' success, row 0 must exist.
                    Dim r = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If r.Success = False Then
                        result.Finalise(username, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    username = r.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
                ' Count is read once, so each entry present at the start is taken once and put
                ' back only if unexpired. The default queue keeps their order. For example, three
                ' entries with the middle one expired leave the other two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next
                ' Newest expiry first, so the freshest entry wins. Both truncated and complete
                ' entries are used only when their TaxReturnID matches exactly.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
                        ' The result is the shared cached item; ApplyLinq later copies it before
                        ' it is returned.
                        result = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next
                ' MasterData is still Nothing only when no cached entry matched, so the database
                ' is queried.
                If result.MasterData Is Nothing Then
                    ' Tick count at creation serves as the entry's ID for CacheExists.
                    result.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row limit are looked up per stored procedure.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USUnemploymentBenefit)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USUnemploymentBenefit)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USUnemploymentBenefit)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    ' Start time in ticks, passed to Finalise on success and on failure.
                    Dim startDate As Long = DateTime.Now.Ticks
                    result.Parameters = result.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception carrying the connection error, caught
                        ' and recorded below.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        ' A second read of SQLParameters yields fresh parameter objects for this
                        ' command.
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        ' Suspends notifications and constraint checks while Fill loads the rows.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        Dim rowCount As Integer = dt.Rows.Count
                        ' When MaxRows is Nothing the comparison is not True, so nothing is cut.
                        ' For example, with MaxRows 500 and 620 rows returned, the first 500 are
                        ' kept and IsMaxRows is set.
                        If rowCount > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If
                        result.MasterData = dt
                        ' Only filled results are cached; a failed query is never added to the
                        ' list.
                        CacheItemList.Add(result)
                        result.Finalise(username, startDate, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        result.Finalise(username, startDate, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(username, startDate, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed result is returned without the row-security filter and without the
                    ' max-rows handler.
                    If Not result.Success Then
                        Return result
                    End If
                End If
                ' Runs for both fresh and cached truncated results.
                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If
                Return result.ApplyLinq(WebUID)
            Finally
                ' Hides the hourglass on every exit, including the early security returns.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Public Function Save(ByVal TaxReturnID As Integer?, ByVal USUnemploymentBenefitYNAnswerID As Integer?, ByVal WebUID As Integer?, Optional ByVal ClientID As Integer? = Nothing) As ProcResult
            Dim sqlParams As New List(Of SqlParameter)
            Dim username As String = Nothing
            ' True when a TaxReturnID is given. It decides whether previous values are read and
            ' selects change-log type 2, or 1 when False.
            Dim SaveCommand As Boolean = TaxReturnID.HasValue
            ' Global default, replaced by the user's own HASCHANGELOG setting when a WebUID is
            ' given.
            Dim withChangeLog = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' InputOutput so the procedure can return the ID, which is read back after
                ' execution.
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("USUnemploymentBenefitYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USUnemploymentBenefitYNAnswerID))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim result As New ProcResult With {.ProcName = "usp_SaveTaxReturn_USUnemploymentBenefit", .RootName = "TaxReturn_USUnemploymentBenefit", .Parameters = sqlParams, .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.SAVE}
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If
                If WebUID.HasValue Then
                    Dim r As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If r.Success = False Then
                        result.Finalise(username, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    username = r.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    withChangeLog = r.Data.Rows(0).Field(Of Boolean)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                    ' An empty result from this full-access check means the user's role may not
                    ' edit the data.
                    r = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, r.Data.Rows(0).Field(Of Integer)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
                    If r.Success = False Then
                        result.Finalise(username, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(r.Data) Then
                        result.Finalise(username, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                    ' Checks that the user may edit data for ClientID; an empty table means access
                    ' is denied.
                    r = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If r.Success = False Then
                        result.Finalise(username, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(r.Data) Then
                        result.Finalise(username, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If
                ' Shown only after the permission checks pass; the outer Finally hides it.
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim changeLog As New Helpers.ChangeLogHelper(SaveCommand, False, False)
                Dim prevDO As CacheItem = Nothing
                Dim prevClientID As Integer? = Nothing
                Dim prevWinScreenID As String = Nothing
                Dim prevTaxReturnID As Integer? = Nothing
                Dim prevUSUnemploymentBenefitYNAnswerID As Integer? = Nothing

                If withChangeLog Then
                    If SaveCommand Then
                        ' Previous values come through the data layer's Get for the same WebUID.
                        ' If no row comes back, they stay Nothing and every field compares as new.
                        prevDO = RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.Get(TaxReturnID, WebUID)
                        If prevDO.Success = False Then
                            result.Finalise(Nothing, Nothing, prevDO.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If
                        If GeneralHelpers.IsNotEmpty(prevDO.Data) Then
                            prevTaxReturnID = prevDO.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            prevUSUnemploymentBenefitYNAnswerID = prevDO.Data.Rows(0).Field(Of Integer?)(Fields.USUNEMPLOYMENTBENEFITYNANSWERID)
                        End If
                    End If
                    changeLog.Compare("TaxReturnID", TaxReturnID, prevTaxReturnID, Nothing, Nothing, False)
                    ' Each side's answer ID is resolved to its YNAnswer display name. It stays
                    ' Nothing when the ID is absent or SafeRows returns Nothing.
                    changeLog.Compare("Received US Unemployment Benefit?", USUnemploymentBenefitYNAnswerID, prevUSUnemploymentBenefitYNAnswerID, If(USUnemploymentBenefitYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USUnemploymentBenefitYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(prevUSUnemploymentBenefitYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, prevUSUnemploymentBenefitYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                End If
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startDate As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USUnemploymentBenefit), .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(sqlParams.ToArray)
                    cmd.ExecuteNonQuery()
                    ' A DBNull output ID is treated as a failed save, even though the procedure
                    ' ran.
                    If cmd.Parameters("@TaxReturnID").Value Is System.DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    End If
                    result.ReturnValue = CType(cmd.Parameters("@TaxReturnID").Value, Integer?)
                    ' Outside the web context, records that this save's data has changed by
                    ' calling DBWebCacheExpiry.Save.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USUnemploymentBenefit)
                    End If
                    result.Finalise(username, startDate, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    result.Finalise(username, startDate, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(username, startDate, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the save succeeded.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' Writes a change log only for a successful save with at least one changed
                    ' value. It re-reads the saved row by the returned ID to get TAXRETURNFULLNAME
                    ' for the entry.
                    If withChangeLog AndAlso result.Success AndAlso changeLog.HasChanges Then
                        Dim NewDO As CacheItem = RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.Get(result.ReturnValue, WebUID)
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(SaveCommand, 2, 1), changeLog.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(NewDO.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), prevClientID, prevWinScreenID, Constants.Enums.DBChangeLogKey.TaxReturn_USUnemploymentBenefit, WebUID, Nothing, Nothing)
                    End If
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
