' Reads and saves a tax return's qualified-health-plan answers through stored procedures. Get
' serves results from an in-memory cache keyed by TaxReturnID and queries the database only on a
' miss. It caps the fetched rows at a configured maximum and then returns a row-security-filtered
' copy for the calling web user. Save checks the web user's role and row permissions, then runs
' the save procedure and expires related caches. When change logging is on, Save calls Get both
' before and after the update to capture old values and the display name for the ChangeLog entry.
' The cache belongs to each API instance, while the activity time, hourglass callbacks and
' security flags are global to RENNONOR.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_QualifiedHealthPlan
Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' A thread-safe bag of cached results. Get prunes it by taking each item out and putting back
    ''' only the unexpired ones.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxReturn_QualifiedHealthPlan"


    ''' <summary>
    ''' True only when exactly one cached item has this id. Ids are the DateTime.Now.Ticks value
    ''' taken when the entry was created.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        ' MasterData starts as Nothing. That is how the code later tells that no cached entry
        ' matched.
        Dim returnCacheItem As New CacheItem(TaxReturnID) With {.ProcName = "usp_GetTaxReturn_QualifiedHealthPlan", .RootName = "TaxReturn_QualifiedHealthPlan", .RootDisplayName = "TDO"}
        Dim CompositeUsername As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' With row security on but no web user, the item is finalised with its last flag set
            ' and returned with no data fetched.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                returnCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return returnCacheItem
            End If

            'Get CompositeUsername
            If WebUID IsNot Nothing Then
                Dim result = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not result.Success Then
                    returnCacheItem.Finalise(CompositeUsername, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return returnCacheItem
                End If
                ' A successful lookup must return at least one row, since row 0 is read directly.
                CompositeUsername = result.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'Purge expired items.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Find a suitable match. Where we have a match return that, otherwise create a cache item.
            For Each cacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                If cacheItem.IsMaxRows Then
                    If Not (GeneralHelpers.ExactMatch(cacheItem.TaxReturnID, TaxReturnID)) Then Continue For
                    returnCacheItem = cacheItem
                    Exit For
                Else
                    If Not (GeneralHelpers.ExactMatch(cacheItem.TaxReturnID, TaxReturnID)) Then Continue For
                    returnCacheItem = cacheItem
                    Exit For
                End If
            Next

            'Have we found a match?
            If returnCacheItem.MasterData Is Nothing Then
                returnCacheItem.CacheItemID = DateTime.Now.Ticks
                returnCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DataItem.TaxReturn_QualifiedHealthPlan)
                returnCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(DAL.Constants.Enums.DataItem.TaxReturn_QualifiedHealthPlan)
                returnCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(DAL.Constants.Enums.DataItem.TaxReturn_QualifiedHealthPlan)
                Using conn As New DAL.Framework.Connection, da As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                    Dim dt As New DataTable
                    Dim startDateTicks As Long = DateTime.Now.Ticks
                    returnCacheItem.Parameters = returnCacheItem.SQLParameters
                    Try
                        ' The hourglass is shown only for a database fetch, but the outer Finally
                        ' hides it on every exit, including the early returns.
                        RENNONOR.ShowDALHourGlass?.Invoke
                        ' A false return from OpenConn becomes an exception, so the connection
                        ' error reaches Finalise through the general catch.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = returnCacheItem.QueryTimeout, .CommandText = returnCacheItem.ProcName}
                        cmd.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraints while Fill loads the rows.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set
                        ' and only the first 500 rows are kept and cached.
                        If (dt.Rows.Count > returnCacheItem.MaxRows) Then
                            returnCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(returnCacheItem.MaxRows).CopyToDataTable
                        End If
                        returnCacheItem.MasterData = dt
                        ' The unfiltered table is cached and shared by every caller. Row filtering
                        ' happens per call in ApplyLinq. If Fill throws, this Add is skipped, so
                        ' failed fetches are not cached.
                        CacheItemList.Add(returnCacheItem)
                        returnCacheItem.Finalise(CompositeUsername, startDateTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As Microsoft.Data.SqlClient.SqlException
                        returnCacheItem.Finalise(CompositeUsername, startDateTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        returnCacheItem.Finalise(CompositeUsername, startDateTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                    End Try
                End Using
                ' A failed fetch is returned as is, carrying its error, without row filtering.
                If Not returnCacheItem.Success Then Return returnCacheItem
            End If

            'Use linq for row security if required.
            If returnCacheItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(returnCacheItem)
            End If
            ' ApplyLinq builds a new table, so callers never get the cached MasterData itself.
            Return returnCacheItem.ApplyLinq(WebUID:=WebUID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' A null TaxReturnID means insert and a non-null one means update. TaxReturnID is an
    ''' InputOutput parameter, so the procedure returns the row's id. That id ends up in ReturnValue
    ''' and is used to re-read the row and to key the change log.
    ''' </summary>
    Public Function Save(QualifiedHealthPlanYNAnswerID As Integer?, QualifiedHealthPlanAdvancePaymentYNAnswerID As Integer?, TaxReturnID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As DAL.Framework.ProcResult
        Dim returnProcResult As DAL.Framework.ProcResult
        Dim SQLParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim CompositeUsername As String = Nothing
        Dim IsUpdateMode As Boolean = TaxReturnID IsNot Nothing
        ' Starts from the global setting, and a web user's own HASCHANGELOG flag replaces it.
        Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

        'Record the time the last save or loadgrid was called. This is used for session time out messages in exceptions.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Create the return result.
            SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QualifiedHealthPlanYNAnswerID", SqlDbType.Int, ParameterDirection.Input, QualifiedHealthPlanYNAnswerID))
            SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QualifiedHealthPlanAdvancePaymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, QualifiedHealthPlanAdvancePaymentYNAnswerID))
            SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            returnProcResult = New DAL.Framework.ProcResult With {.ProcName = "usp_SaveTaxReturn_QualifiedHealthPlan", .RootName = "TaxReturn_QualifiedHealthPlan", .Parameters = SQLParameters, .ProcType = Constants.Enums.ProcType.SAVE}
            ' As in Get, row security without a web user ends the call before any security lookup
            ' or database work.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                returnProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return returnProcResult
            End If

            'Get CompositeUsername, Change Log required and Role Security if web user.
            If WebUID IsNot Nothing Then
                Dim result = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not result.Success Then
                    returnProcResult.Finalise(CompositeUsername, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return returnProcResult
                End If
                CompositeUsername = result.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                HasChangeLog = result.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                'Role Security check. Checks the current user role against the stored proc flagged as requiring role security. If the current user role is a full access role then continue to save. Otherwise the current user is not allowed to save.
                result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not result.Success Then
                    returnProcResult.Finalise(CompositeUsername, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return returnProcResult
                End If
                If GeneralHelpers.IsEmpty(result.Data) Then
                    returnProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return returnProcResult
                Else
                    'Now do a row security check
                    result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not result.Success Then
                        returnProcResult.Finalise(CompositeUsername, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return returnProcResult
                    End If
                    If GeneralHelpers.IsEmpty(result.Data) Then
                        returnProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return returnProcResult
                    End If
                End If
            End If

            RENNONOR.ShowDALHourGlass?.Invoke

            'Need to get the ChangeText and ChangeType before we do the actual update. We only need to do this if has ChangeLog.
            Dim ChangeLog As New DAL.Helpers.ChangeLogHelper(IsUpdateMode, False, False)
            Dim currentItem As CacheItem = Nothing, ChangeTextID As Integer? = Nothing, ChangeTextName As String = Nothing
            Dim old_QUALIFIEDHEALTHPLANYNANSWERID As Integer? = Nothing
            Dim old_QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID As Integer? = Nothing
            Dim old_TAXRETURNID As Integer? = Nothing
            ' On update, the current values are read through Get, so they come from the cache and
            ' the caller's row filter. If no row is visible, the old values stay Nothing and every
            ' supplied value is compared against Nothing.
            If HasChangeLog Then
                If IsUpdateMode Then
                    currentItem = RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.Get(TaxReturnID:=TaxReturnID, WebUID:=WebUID)
                    If Not currentItem.Success Then
                        returnProcResult.Finalise(Nothing, Nothing, currentItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return returnProcResult
                    End If
                    If GeneralHelpers.IsNotEmpty(currentItem.Data) Then
                        old_QUALIFIEDHEALTHPLANYNANSWERID = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.QUALIFIEDHEALTHPLANYNANSWERID)
                        old_QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID)
                        old_TAXRETURNID = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                    End If
                End If

                ' Each Compare receives the new and old answer ids plus their YNAnswer display
                ' names. A null id skips the lookup, and SafeRows with ?. yields Nothing when no
                ' answer row is found.
                ChangeLog.Compare(Of Integer?)("US Qualified Health Plan", QualifiedHealthPlanYNAnswerID, old_QUALIFIEDHEALTHPLANYNANSWERID, If(QualifiedHealthPlanYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, QualifiedHealthPlanYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), If(old_QUALIFIEDHEALTHPLANYNANSWERID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, old_QUALIFIEDHEALTHPLANYNANSWERID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                ChangeLog.Compare(Of Integer?)("Premium Tax Credit Advance Payment?", QualifiedHealthPlanAdvancePaymentYNAnswerID, old_QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID, If(QualifiedHealthPlanAdvancePaymentYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, QualifiedHealthPlanAdvancePaymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), If(old_QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, old_QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                ' TaxReturnID is compared without display names.
                ChangeLog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, old_TAXRETURNID, Nothing, Nothing, False)
            End If

            'Now update the item.
            Using conn As New DAL.Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim startDateTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DataItem.SaveTaxReturn_QualifiedHealthPlan), .CommandText = returnProcResult.ProcName}
                    cmd.Parameters.AddRange(SQLParameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' The procedure must set the output TaxReturnID. A DBNull is turned into an
                    ' exception, so the save is reported as failed.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                    returnProcResult.ReturnValue = CType(cmd.Parameters("@TaxReturnID").Value, Integer?)
                    ' Only non-web callers record a cache-expiry entry for this save's data item
                    ' through DBWebCacheExpiry.Save.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DataItem.SaveTaxReturn_QualifiedHealthPlan)
                    End If
                    returnProcResult.Finalise(CompositeUsername, startDateTicks, Nothing, Nothing, Nothing, False)
                Catch ex As Microsoft.Data.SqlClient.SqlException
                    returnProcResult.Finalise(CompositeUsername, startDateTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    returnProcResult.Finalise(CompositeUsername, startDateTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the save succeeded, before the re-read below.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The change log is written only when logging is on, the save succeeded and
                    ' Compare found differences. The saved row is fetched again to take
                    ' TAXRETURNFULLNAME as the entry's display name, and ChangeTextID and
                    ' ChangeTextName are passed as still Nothing.
                    If HasChangeLog AndAlso returnProcResult.Success AndAlso ChangeLog.HasChanges Then
                        Dim newItem As CacheItem = RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.Get(returnProcResult.ReturnValue, WebUID)
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdateMode, Constants.Enums.ChangeType.Update, Constants.Enums.ChangeType.Insert), ChangeLog.ChangeText, returnProcResult.ReturnValue, GeneralHelpers.SafeRows(newItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), ChangeTextID, ChangeTextName, Constants.Enums.ChangeLogItem.TaxReturn_QualifiedHealthPlan, WebUID, Nothing, Nothing)
                    End If
                    If conn IsNot Nothing Then conn.CloseConn()
                End Try
            End Using

            Return returnProcResult
        Finally
            ' The hourglass is hidden on every exit, including the security early returns that
            ' happen before it was shown.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function
End Class
End Namespace
