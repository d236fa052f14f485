' Reads and saves a tax return's US partnership answers through two stored procedures, and keeps
' read results in an in-memory cache. Get checks row security and resolves the database user, then
' drops expired cache entries. It reuses a matching cached item or else runs
' usp_GetTaxReturn_USPartnership, caps the rows at MaxRows, and returns a per-user filtered copy
' via ApplyLinq. Save checks the user, role and row security, reads the current values for a
' change log when logging is on, runs usp_SaveTaxReturn_USPartnership, expires save-related cache
' and logs the changes on success. Both methods hide the DAL hourglass in an outer Finally.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USPartnership

    Public Class API

#Region " Declarations "

        ''' <summary>
        ''' Server, database and login used for each connection that Get and Save open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Cache of read results shared by all Get calls on this instance. BlockingCollection
        ''' allows TryTake and Add to be called from several threads.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_USPartnership"

#End Region

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item has this ID. IDs come from Date.Now.Ticks at load
        ''' time.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim items = From item In CacheItemList
                            Where item.CacheItemID = id
                Return items.Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a CacheItem whose Success and error state are set by Finalise, so callers must
        ''' check Success before using the data. Both arguments default to Nothing.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
                            Optional WebUID As Integer? = Nothing) As CacheItem

            Dim c As New CacheItem(TaxReturnID) With
            {
                .ProcName = "usp_GetTaxReturn_USPartnership",
                .RootName = "TaxReturn_USPartnership",
                .RootDisplayName = "TDO"
            }
            Dim lDBUser As String = Nothing

            ' Update the RENNONOR last activity date time... 
            ' The purpose of this value is for web clients, as web clients remain connected to the database, 
            ' it will only remain the length of a http timeout, i.e. 20 minutes
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on, a call without a WebUID is finalised at once with the last
                ' Finalise flag set to True, and no query runs. The outer Finally still hides the
                ' hourglass.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    c.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return c
                End If

                If WebUID.HasValue Then
                    ' Looks up the database user for this WebUID, and on failure copies its
                    ' extended error into the result. Only the first row's COMPOSITEUSERNAME is
                    ' used, and it is passed to each later Finalise call.
                    Dim r As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not r.Success Then
                        c.Finalise(lDBUser, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return c
                    Else
                        lDBUser = r.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                ' Remove expired items from the cache
                For n = 1 To CacheItemList.Count
                    ' The loop count is taken from Count at the start, so each item present then
                    ' is taken once. Unexpired items are added back and expired ones are dropped.
                    ' For example, with three items of which one has expired, two remain after
                    ' three passes.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Attempt to get matching item, ordered by expirty datetime descending,
                ' so that maxrows items are found first (if they exist)
                For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                    ' Both branches pick the first item whose TaxReturnID matches exactly. Because
                    ' of the descending sort, the newest matching entry is chosen whatever its
                    ' IsMaxRows flag.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            c = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            c = item
                            Exit For
                        End If
                    End If
                Next

                ' MasterData is still Nothing only when no cached item was picked, because each
                ' cached item is added only after its MasterData is set. This is the cache-miss
                ' path that queries the database.
                If c.MasterData Is Nothing Then

                    ' The new entry uses a tick count as its ID and reads its timeout, expiry
                    ' minutes and row cap from per-procedure settings.
                    c.CacheItemID = Date.Now.Ticks
                    c.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USPartnership)
                    c.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USPartnership)
                    c.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USPartnership)

                    Dim cn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    ' Start time in ticks, passed to each Finalise call below.
                    Dim ts As Long = Date.Now.Ticks

                    c.Parameters = c.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(cn.ConnectionError)
                        End If

                        cmd = New SqlCommand With
                              {
                                .Connection = cn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = c.QueryTimeout,
                                .CommandText = c.ProcName
                              }
                        ' Calling SQLParameters again builds new SqlParameter objects, so the
                        ' command gets its own set rather than the list stored in c.Parameters. A
                        ' SqlParameter can belong to only one parameter collection.
                        cmd.Parameters.AddRange(c.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads rows, and EndLoadData turns them back on.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Rows past MaxRows are dropped and the item is flagged. For example, with
                        ' MaxRows 500 and 620 rows returned, the first 500 rows are kept and
                        ' IsMaxRows becomes True.
                        If dt.Rows.Count > c.MaxRows Then
                            c.IsMaxRows = True
                            dt = (From row In dt Take c.MaxRows).CopyToDataTable
                        End If

                        c.MasterData = dt
                        ' Only items that loaded fully are cached, because an exception in Fill
                        ' skips this Add. A failed load is therefore never reused by a later call.
                        CacheItemList.Add(c)

                        c.Finalise(lDBUser, ts, Nothing, Nothing, Nothing, False)

                    Catch sqlex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments, and
                        ' either way Finalise sets the c.Success value checked below.
                        c.Finalise(lDBUser, ts, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        c.Finalise(lDBUser, ts, Nothing, ex, Nothing, False)
                    Finally
                        ' The connection and the adapter are released whether or not the load
                        ' succeeded.
                        If cn IsNot Nothing Then
                            cn.CloseConn()
                        End If
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load is returned as it is, without the max-rows handler or the
                    ' per-user filtering.
                    If Not c.Success Then
                        Return c
                    End If

                End If

                ' Runs for both fresh and cached results, so the handler is called each time a
                ' capped item is returned.
                If c.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(c)
                End If

                ' The cached item itself is never returned. Callers get a filtered copy, so their
                ' changes do not reach the cache.
                Return c.ApplyLinq(WebUID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Returns a ProcResult whose ReturnValue holds the TaxReturnID output by the procedure on
        ''' success. ClientID is used only for the row security check.
        ''' </summary>
        Public Function Save(TaxReturnID As Integer?,
                             USPartnershipYNAnswerID As Integer?,
                             USPartnershipScheduleK1AvailabilityTypeID As Integer?,
                             WebUID As Integer?,
                             Optional ClientID As Integer? = Nothing) As Framework.ProcResult

            ' Create the parameter array and a ChangeLog object
            Dim p As New List(Of SqlParameter)
            Dim lDBUser As String = Nothing
            ' True when a TaxReturnID is passed. This flag decides whether existing data is read
            ' below and which value is passed to ChangeLog.Save.
            Dim lIsNew As Boolean = TaxReturnID.HasValue
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            ' Update the RENNONOR last activity date time... 
            ' The purpose of this value is for web clients, as web clients remain connected to the database, 
            ' it will only remain the length of a http timeout, i.e. 20 minutes
            RENNONOR.LastActivityDateTime = Date.Now


            Try

                ' Update the ProcResult object with critical data
                p.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                p.Add(Helpers.ParameterHelper.CreateParameter("USPartnershipYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USPartnershipYNAnswerID))
                p.Add(Helpers.ParameterHelper.CreateParameter("USPartnershipScheduleK1AvailabilityTypeID", SqlDbType.Int, ParameterDirection.Input, USPartnershipScheduleK1AvailabilityTypeID))
                p.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim r As New Framework.ProcResult With
                {
                    .ProcName = "usp_SaveTaxReturn_USPartnership",
                    .RootName = "TaxReturn_USPartnership",
                    .Parameters = p,
                    .ProcType = Constants.Enums.ProcType.SAVE
                }

                ' Same rule as in Get: with row security on and no WebUID, the result is finalised
                ' with the last flag set to True and nothing is saved.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    r.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return r
                End If

                If WebUID.HasValue Then
                    Dim u As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not u.Success Then
                        r.Finalise(lDBUser, Nothing, u.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return r
                    Else
                        lDBUser = u.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        ' The user's own change-log setting replaces the global RENNONOR.HasChangeLog
                        ' value.
                        hasChangeLog = u.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                        ' Checks full-access role security for the user's USERROLEID, passing a
                        ' fixed numeric first argument. A failed lookup or an empty result ends
                        ' the save with an error.
                        u = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, u.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                        If Not u.Success Then
                            r.Finalise(lDBUser, Nothing, u.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return r
                        ElseIf GeneralHelpers.IsEmpty(u.Data) Then
                            r.Finalise(lDBUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return r
                        End If

                        ' Row security for the given ClientID and WebUID. An empty result refuses
                        ' the save with a message.
                        u = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                        If Not u.Success Then
                            r.Finalise(lDBUser, Nothing, u.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return r
                        ElseIf GeneralHelpers.IsEmpty(u.Data) Then
                            r.Finalise(lDBUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                            Return r
                        End If
                    End If
                End If

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Collects field-by-field differences between the new arguments and the existing
                ' values. Its HasChanges and ChangeText are read after the save.
                Dim cl As New Helpers.ChangeLogHelper(lIsNew, False, False)

                Dim existingData As CacheItem = Nothing
                Dim existingClientID As Integer? = Nothing
                Dim existingClientName As String = Nothing
                Dim existingTaxReturnID As Integer? = Nothing
                Dim existingUSPartnershipYNAnswerID As Integer? = Nothing
                Dim existingUSPartnershipScheduleK1AvailabilityTypeID As Integer? = Nothing

                ' Existing values are read only when change logging is on and lIsNew is True.
                ' Otherwise they stay Nothing, so each Compare weighs the new value against
                ' Nothing.
                If hasChangeLog Then
                    If lIsNew Then
                        ' Goes through the shared data layer rather than Me.Get, so its caching
                        ' and per-user filtering apply. Only the first row is read, and only when
                        ' the result is not empty.
                        existingData = RENNONOR.DataLayer.TaxReturn_USPartnership.Get(TaxReturnID, WebUID)
                        If Not existingData.Success Then
                            r.Finalise(Nothing, Nothing, existingData.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return r
                        Else
                            If GeneralHelpers.IsNotEmpty(existingData.Data) Then
                                existingTaxReturnID = existingData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                                existingUSPartnershipYNAnswerID = existingData.Data.Rows(0).Field(Of Integer?)(Fields.USPARTNERSHIPYNANSWERID)
                                existingUSPartnershipScheduleK1AvailabilityTypeID = existingData.Data.Rows(0).Field(Of Integer?)(Fields.USPARTNERSHIPSCHEDULEK1AVAILABILITYTYPEID)
                            End If
                        End If
                    End If

                    cl.Compare("TaxReturnID", TaxReturnID, existingTaxReturnID)
                    ' Display names for the old and new answer IDs come from extra YNAnswer
                    ' lookups. The ?. operator turns a Nothing row from SafeRows into a Nothing
                    ' name rather than an exception.
                    cl.Compare("US Company, Partnership or Trust?", USPartnershipYNAnswerID, existingUSPartnershipYNAnswerID,
                               If(USPartnershipYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USPartnershipYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing),
                               If(existingUSPartnershipYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existingUSPartnershipYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
                    cl.Compare("Schedule K1 Available?", USPartnershipScheduleK1AvailabilityTypeID, existingUSPartnershipScheduleK1AvailabilityTypeID,
                               If(USPartnershipScheduleK1AvailabilityTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.ScheduleK1AvailabilityType.Get(USPartnershipScheduleK1AvailabilityTypeID, WebUID).Data, 0)?.Field(Of String)(Silos.ScheduleK1AvailabilityType.Fields.AVAILABILITYTYPENAME), Nothing),
                               If(existingUSPartnershipScheduleK1AvailabilityTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.ScheduleK1AvailabilityType.Get(existingUSPartnershipScheduleK1AvailabilityTypeID, WebUID).Data, 0)?.Field(Of String)(Silos.ScheduleK1AvailabilityType.Fields.AVAILABILITYTYPENAME), Nothing))

                End If

                Dim cn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim ts As Long = Date.Now.Ticks

                Try

                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    ' The timeout comes from the save procedure's own setting, not from any cached
                    ' item.
                    cmd = New SqlCommand With
                          {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USPartnership),
                            .CommandText = r.ProcName
                          }
                    cmd.Parameters.AddRange(p.ToArray())
                    cmd.ExecuteNonQuery()

                    ' TaxReturnID was added as an InputOutput parameter, so the procedure reports
                    ' the saved row's ID here. A DBNull output counts as a failure and lands in
                    ' the general Catch.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        r.ReturnValue = cmd.Parameters("@TaxReturnID").Value
                    End If

                    ' Only non-web callers record a web cache expiry for this procedure.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USPartnership)
                    End If
                    r.Finalise(lDBUser, ts, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    r.Finalise(lDBUser, ts, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    r.Finalise(lDBUser, ts, Nothing, ex, Nothing, False)
                Finally

                    ' Runs in Finally, so save-related cache expires even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' The change log is written only after a successful save that changed
                    ' something. The saved row is reloaded by the returned ID to get
                    ' TAXRETURNFULLNAME for the entry.
                    If hasChangeLog AndAlso r.Success Then
                        If cl.HasChanges Then
                            Dim newData = RENNONOR.DataLayer.TaxReturn_USPartnership.Get(r.ReturnValue, WebUID)
                            RENNONOR.DataLayer.ChangeLog.Save(,
                                                            If(lIsNew, 2, 1),
                                                            cl.ChangeText,
                                                            r.ReturnValue,
                                                            GeneralHelpers.SafeRows(newData.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                             existingClientID, existingClientName, Constants.Enums.DBChangeLogKey.TaxReturn_USPartnership, WebUID)
                        End If
                    End If

                    ' The connection is closed after the change-log step, whether or not the save
                    ' succeeded.
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                End Try

                Return r

            Finally
                ' Runs on every exit, including the early security returns made before
                ' ShowDALHourGlass was called.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
