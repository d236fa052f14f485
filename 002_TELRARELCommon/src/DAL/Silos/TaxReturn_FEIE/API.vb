' Reads and saves a tax return's FEIE answers through two stored procedures, keeping read results
' in a thread-safe list shared by every call on one instance. Get records activity, enforces row
' security and resolves the caller's composite user name. It then drops expired cache entries and
' reuses an entry with the same TaxReturnID, or runs usp_GetTaxReturn_FEIE, caps the rows and
' caches the result. Successful reads reach the caller through ApplyLinq for their WebUID. Save
' checks role and row permissions for web users, optionally builds a change log against the
' current row read through Get, runs usp_SaveTaxReturn_FEIE, expires related caches and writes the
' log. Both methods report database outcomes through Finalise on their result object.
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_FEIE
Public Class API

#Region "Variables"

    ''' <summary>
    ''' Connection details for every database open in Get and Save; set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Populated cache entries for this instance; Get removes expired entries, adds newly read ones
    ''' and matches entries by TaxReturnID.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_FEIE"

    Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' True only when exactly one entry has this CacheItemID; Get assigns IDs from
            ' Date.Now.Ticks when it populates an entry.
            CacheExists = (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "New"

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        MyBase.New()
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns a TaxReturn_FEIE entry for TaxReturnID, filtered for WebUID by ApplyLinq. Database
    ''' failures while populating come back on the result through Finalise with Success false, not
    ''' as exceptions.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Int32? = Nothing, Optional WebUID As Int32? = Nothing) As CacheItem

        ' Starts as an empty entry carrying the requested TaxReturnID; a matching cached entry
        ' replaces it, and MasterData still being Nothing afterwards is what triggers the database
        ' read.
        Dim result As New CacheItem(TaxReturnID)
        result.ProcName = "usp_GetTaxReturn_FEIE"
        result.RootName = "TaxReturn_FEIE"
        result.RootDisplayName = "TDO"

        Dim lCompositeUserName As String = Nothing
        ' Recorded on every call, including calls refused by row security.
        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            '---------------------------------------
            'Ensure row security for web development 
            '---------------------------------------

            If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                ' With row security on, anonymous calls are refused before any cache or database
                ' work; in Get the last Finalise argument is True only on this path.
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            '------------------
            'Get composite name
            '------------------

            If WebUID IsNot Nothing Then

                ' A failed web user lookup ends the call with that lookup's extended error
                ' message.
                Dim dbuser = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbuser.Success Then
                    result.Finalise(lCompositeUserName, Nothing, dbuser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                ' Read from the first row and passed to every later Finalise call.
                lCompositeUserName = dbuser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If

            '----------------------------------------------'
            'Remove expired items from the all caches etc. '
            '----------------------------------------------'

            For n = 1 To CacheItemList.Count
                ' The loop bound is read once, and BlockingCollection defaults to a FIFO
                ' ConcurrentQueue, so each entry present at the start is taken once and re-added
                ' at the back only if unexpired. Expired entries are dropped by not being
                ' re-added: with 3 entries, 1 of them expired, 3 takes and 2 adds leave 2.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            '--------------------------------------------------'
            'Check that the cache hasn't already been populated'
            '--------------------------------------------------'

            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' Entries are scanned newest expiry first, so when several match TaxReturnID the
                ' one expiring last is reused; capped and uncapped entries are matched by the same
                ' ExactMatch test.
                If item.IsMaxRows Then
                    If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        result = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If
                If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    result = item
                    Exit For
                End If
            Next

            '-----------------------------------------------------------'
            'Populate the cache and apply parameters for the first time'
            '-----------------------------------------------------------'

            If result.MasterData Is Nothing Then

                ' Ticks give the new entry a time-based ID; timeout, expiry minutes and row cap
                ' come from the per-procedure settings for usp_GetTaxReturn_FEIE.
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_FEIE)
                result.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_FEIE)
                result.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_FEIE)

                Dim connection As New DAL.Framework.Connection
                Dim command As SqlClient.SqlCommand
                Dim sqlAdapter As New SqlClient.SqlDataAdapter

                Dim dt As New DataTable
                Dim startTicks As Int64 = Date.Now.Ticks
                result.Parameters = result.SQLParameters

                Try
                    ' Shown only when the database is actually queried; the outer Finally hides it
                    ' on every exit.
                    Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception, so it is reported through the general
                    ' Exception handler below with the connection's error text.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                    command = New SqlClient.SqlCommand
                    With command
                        .Connection = connection.Conn
                        .CommandType = Data.CommandType.StoredProcedure
                        .CommandTimeout = result.QueryTimeout
                        .CommandText = result.ProcName
                        .Parameters.AddRange(result.SQLParameters.ToArray)
                    End With

                    sqlAdapter.SelectCommand = command

                    ' BeginLoadData and EndLoadData suspend notifications, index maintenance and
                    ' constraints while Fill loads the table.
                    dt.BeginLoadData()
                    sqlAdapter.Fill(dt) 'Caution: This is not SELECT *, it is the right way
                    dt.EndLoadData()

                    Dim rowCount As Int32 = dt.Rows.Count
                    ' Rows beyond MaxRows are discarded and the entry is flagged: with MaxRows 500
                    ' and 620 rows returned, the first 500 are kept and IsMaxRows is True.
                    If rowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = (From row As DataRow In dt.AsEnumerable Take result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt
                    ' The entry is cached only after a successful fill; an exception skips this,
                    ' so failures are never cached and the next call queries again.
                    CacheItemList.Add(result)
                    result.Finalise(lCompositeUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SQL errors go in the fifth Finalise argument and all other errors in the
                    ' fourth, keeping database errors apart from the rest.
                    result.Finalise(lCompositeUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(lCompositeUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the read succeeded, releasing the connection and the
                    ' adapter.
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                    sqlAdapter.Dispose()
                End Try

                ' A failed read is returned unfiltered at once, skipping the max-rows handler and
                ' ApplyLinq.
                If Not result.Success Then Return result

            End If

            ' The optional max-rows handler runs on cache hits as well as fresh reads, because
            ' IsMaxRows stays on the cached entry.
            If result.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            ' Callers get what ApplyLinq builds for this WebUID rather than the cached entry
            ' itself.
            Return result.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns made before the hourglass was shown.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Inserts when TaxReturnID is Nothing and updates otherwise; ClientID is not sent to the
    ''' procedure and is used only for the row-security check. The saved ID comes back in
    ''' ReturnValue. Exceptions raised outside the inner database Try, such as in permission lookups
    ''' or change-log building, reach the caller, though the hourglass is still hidden.
    ''' </summary>
    Public Function Save(TaxReturnID As Int32?,
                         FEIEYNAnswerID As Int32?,
                         FEIEYear As Int32?,
                         SpouseFEIEYNAnswerID As Int32?,
                         SpouseFEIEYear As Int32?,
                         WebUID As Int32?,
                         Optional ClientID As Int32? = Nothing) As DAL.Framework.ProcResult

        Const ProcName As String = "usp_SaveTaxReturn_FEIE"
        Dim lParameters As New List(Of SqlClient.SqlParameter)
        Dim lCompositeUserName As String = Nothing

        ' Inserting means no TaxReturnID was given; this also picks the change-log action code and
        ' decides whether old values are read.
        Dim inserting As Boolean = ((Not TaxReturnID.HasValue) OrElse (TaxReturnID Is Nothing))
        ' Global default, replaced below by the web user's own HASCHANGELOG flag when WebUID is
        ' given.
        Dim hasChangeLog As Boolean = Helpers.RENNONOR.HasChangeLog
        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' InputOutput so the procedure can hand the ID back; it is read after execution and
            ' must not be null.
            lParameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            lParameters.Add(Helpers.ParameterHelper.CreateParameter("FEIEYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FEIEYNAnswerID))
            lParameters.Add(Helpers.ParameterHelper.CreateParameter("FEIEYear", SqlDbType.Int, ParameterDirection.Input, FEIEYear))
            lParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseFEIEYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseFEIEYNAnswerID))
            lParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseFEIEYear", SqlDbType.Int, ParameterDirection.Input, SpouseFEIEYear))
            lParameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim result As New DAL.Framework.ProcResult With {
                .ProcName = ProcName,
                .RootName = "TaxReturn_FEIE",
                .Parameters = lParameters,
                .ProcType = DAL.Constants.Enums.ProcType.SAVE
            }

            '------------------------------------'
            'Ensure row security for web security'
            '------------------------------------'

            If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                ' Anonymous saves are refused under row security before any permission lookup or
                ' database write.
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            '------------------
            'Get composite name
            '------------------

            If WebUID IsNot Nothing Then

                Dim user As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not user.Success Then
                    result.Finalise(lCompositeUserName, Nothing, user.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                lCompositeUserName = user.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' The user's own change-log setting overrides the global one for the rest of this
                ' save.
                hasChangeLog = user.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                '-------------------------------------'
                'Ensure full access (role modifier) for web development
                '-------------------------------------'

                user = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, user.Data.Rows(0).Field(Of Int32)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))

                ' The role check must succeed and return at least one row; an empty table means
                ' the role lacks full access, and the save is refused.
                If Not user.Success Then
                    result.Finalise(lCompositeUserName, Nothing, user.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                If Helpers.GeneralHelpers.IsEmpty(user.Data) Then
                    result.Finalise(lCompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If


                '-------------------------------------------'
                'Ensure row security for web development '
                '-------------------------------------------'

                user = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                ' Row security for ClientID and WebUID must also succeed and return rows; none
                ' means the user may not edit this client's data.
                If Not user.Success Then
                    result.Finalise(lCompositeUserName, Nothing, user.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                If Helpers.GeneralHelpers.IsEmpty(user.Data) Then
                    result.Finalise(lCompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If

                ' On update the existing row must come back non-empty from Get for this WebUID, so
                ' an ID the user cannot read is refused even when the client check passed.
                If Not inserting Then
                    Dim existing As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.Get(TaxReturnID, WebUID)
                    If Not existing.Success Then
                        result.Finalise(lCompositeUserName, Nothing, existing.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    If Helpers.GeneralHelpers.IsEmpty(existing.Data) Then
                        result.Finalise(lCompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If
            End If


            ' Shown only after all permission checks pass; the outer Finally hides it.
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            '--------------'
            'Build the log '
            '--------------'

            Dim ChangeLog As New DAL.Helpers.ChangeLogHelper(Not inserting, False, False)

            ' On insert the old values stay Nothing, so each comparison is against an empty old
            ' value.
            Dim oldData As CacheItem = Nothing
            Dim oldClientID As Int32? = Nothing
            Dim oldClientCode As String = Nothing
            Dim oldTaxReturnID As Int32? = Nothing
            Dim oldFEIEYNAnswerID As Int32? = Nothing
            Dim oldFEIEYear As Int32? = Nothing
            Dim oldSpouseFEIEYNAnswerID As Int32? = Nothing
            Dim oldSpouseFEIEYear As Int32? = Nothing

            If hasChangeLog Then

                If Not inserting Then

                    ' Reads the current row through Get, which may serve it from this instance's
                    ' cache rather than the database.
                    oldData = Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.Get(TaxReturnID, WebUID)

                    If Not oldData.Success Then
                        result.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    ' If no row came back, the old values remain Nothing.
                    If Helpers.GeneralHelpers.IsNotEmpty(oldData.Data) Then
                        oldTaxReturnID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.TAXRETURNID)
                        oldFEIEYNAnswerID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.FEIEYNANSWERID)
                        oldFEIEYear = oldData.Data.Rows(0).Field(Of Int32?)(Fields.FEIEYEAR)
                        oldSpouseFEIEYNAnswerID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.SPOUSEFEIEYNANSWERID)
                        oldSpouseFEIEYear = oldData.Data.Rows(0).Field(Of Int32?)(Fields.SPOUSEFEIEYEAR)
                    End If
                End If

                ChangeLog.Compare("TaxReturnID", TaxReturnID, oldTaxReturnID, Nothing, Nothing, False)
                ' Yes/no answers are logged with display names looked up through YNAnswer for both
                ' the new and the old ID; a missing ID, or a lookup with no row, gives Nothing as
                ' the name.
                ChangeLog.Compare("FEIE?", FEIEYNAnswerID, oldFEIEYNAnswerID, If(FEIEYNAnswerID.HasValue, Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, FEIEYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldFEIEYNAnswerID.HasValue, Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, oldFEIEYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                ChangeLog.Compare("Last FEIE Claim Year", FEIEYear, oldFEIEYear, Nothing, Nothing, False)
                ChangeLog.Compare("Spouse FEIE?", SpouseFEIEYNAnswerID, oldSpouseFEIEYNAnswerID, If(SpouseFEIEYNAnswerID.HasValue, Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, SpouseFEIEYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldSpouseFEIEYNAnswerID.HasValue, Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, oldSpouseFEIEYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                ChangeLog.Compare("Spouse Last FEIE Claim Year", SpouseFEIEYear, oldSpouseFEIEYear, Nothing, Nothing, False)
            End If

            '-----------------'
            ' Update database '
            '-----------------'
            Dim connection As New DAL.Framework.Connection
            Dim startTicks = Date.Now.Ticks

            Try
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                Dim command As New SqlClient.SqlCommand
                With command
                    .Connection = connection.Conn
                    .CommandType = Data.CommandType.StoredProcedure
                    .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_FEIE)
                    .CommandText = result.ProcName
                    .Parameters.AddRange(lParameters.ToArray)
                    .ExecuteNonQuery()
                End With

                ' A null output ID counts as a failure and is reported through the general
                ' Exception handler.
                If command.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                ' Becomes ReturnValue, which is used below to reread the row for the change log.
                result.ReturnValue = command.Parameters("@TaxReturnID").Value

                ' Only non-web callers also call DBWebCacheExpiry.Save for this procedure.
                If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_FEIE)
                result.Finalise(lCompositeUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
                result.Finalise(lCompositeUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(lCompositeUserName, startTicks, Nothing, ex, Nothing, False)
            Finally

                'The cache should be expired registardless of whether the sql update was successful or not
                CacheExpiry.ExpireSaveRelatedCache()

                ' Logged only when logging is on, the save succeeded and Compare found changes.
                ' The row is reread through Get so the log can carry its TAXRETURNFULLNAME, and
                ' the action code is 1 for an insert and 2 for an update. This runs after the
                ' related caches were expired above.
                If hasChangeLog AndAlso result.Success AndAlso ChangeLog.HasChanges Then
                    Dim [new] = Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.Get(result.ReturnValue, WebUID)
                    Helpers.RENNONOR.DataLayer.ChangeLog.Save(
                    Nothing, If(inserting, 1, 2),
                    ChangeLog.ChangeText, result.ReturnValue, [new].Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                    oldClientID, oldClientCode, Constants.Enums.DBChangeLogKey.TaxReturn_FEIE, WebUID, Nothing, Nothing)
                End If
                If connection IsNot Nothing Then connection.CloseConn()
                connection.Dispose()
            End Try

            Return result

        Finally
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
