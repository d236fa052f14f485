' Reads, saves and deletes TaxTrip rows through stored procedures, keeping read results in an
' in-memory list of CacheItem objects. Get drops expired entries and reuses the newest matching
' cached item, or else queries usp_GetTaxTrip, caps the rows and caches the result; it then
' returns the item passed through ApplyLinq. Save and Delete share one gate: with row security on,
' a WebUID is required, and a supplied WebUID must resolve to a user who passes the role and row
' security checks. Both can build a change log by comparing the stored row, read before the write,
' with the new values. Both call a cache expiry helper in a Finally, whatever the outcome, and
' every method stamps LastActivityDateTime and hides the hourglass in an outer Finally.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxTrip

    ''' <summary>
    ''' Each instance owns its own cache list, and the credentials fixed at construction are used
    ''' for every procedure call.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance. Items are added only after a successful query
        ''' has set MasterData, and expired items are dropped at the start of each Get.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxTrip"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries this id; no match and duplicate
                ' ids both give False. Ids are taken from Date.Now.Ticks when an entry is created.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Query and connection failures are recorded on the returned item through Finalise rather
        ''' than thrown, so callers check Success on the result.
        ''' </summary>
        Public Function [Get](Optional TaxTripID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' Starts as a fresh item keyed by TaxTripID. It is replaced if a cached item matches,
            ' and a MasterData that is still Nothing later means the database must be queried.
            Dim cacheExpiryItem As New CacheItem(TaxTripID) With {
                .ProcName = "usp_GetTaxTrip",
                .RootName = "TaxTrip",
                .RootDisplayName = "TaxTrip"
            }

            Dim cacheUsername As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' With row security on, a call without WebUID is finalised with the last flag set
                ' and returns without touching the cache or the database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    cacheExpiryItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheExpiryItem
                Else
                    If WebUID.HasValue Then
                        ' A failed user lookup ends the call with the lookup's extended error;
                        ' otherwise the composite user name from row 0 is carried into every
                        ' Finalise below.
                        Dim cacheUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                        If Not cacheUser.Success Then
                            cacheExpiryItem.Finalise(cacheUsername, Nothing, cacheUser.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return cacheExpiryItem
                        End If
                        cacheUsername = cacheUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                ' Purge pass. The For bound is evaluated once, so each item present at the start
                ' is taken once and re-added only if it has not yet expired. BlockingCollection's
                ' default queue backing puts re-added items at the back, so no item is visited
                ' twice. Example: three items with one expired leave two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so when several cached items match the same TaxTripID the
                ' most recently cached one is reused. Capped and uncapped items are matched in the
                ' same way.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxTripID, TaxTripID) Then
                            cacheExpiryItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxTripID, TaxTripID) Then
                            cacheExpiryItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Only the fresh item lacks MasterData, because items go into the list only after
                ' MasterData has been set.
                If cacheExpiryItem.MasterData Is Nothing Then
                    With cacheExpiryItem
                        ' The creation ticks become the entry's CacheItemID, which CacheExists
                        ' looks up.
                        .CacheItemID = Date.Now.Ticks
                        ' Timeout, cache lifetime and row cap are each looked up per procedure
                        ' from the data layer.
                        .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxTrip)
                        .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxTrip)
                        .MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxTrip)
                        Dim conn As New Connection
                        Dim cmd As SqlClient.SqlCommand
                        Dim adapter As New SqlClient.SqlDataAdapter
                        Dim table As New DataTable
                        ' Start time passed to Finalise on every outcome, whether success or
                        ' failure.
                        Dim ticks As Long = Date.Now.Ticks
                        ' The same SQLParameters list is recorded on the item and is added to the
                        ' command below.
                        .Parameters = .SQLParameters
                        Try
                            ' The hourglass is shown only on a cache miss; cached hits return
                            ' without it.
                            RENNONOR.ShowDALHourGlass?.Invoke()
                            ' A failed open becomes an exception, so the Catch below finalises the
                            ' item with the connection error.
                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                            cmd = New SqlClient.SqlCommand() With {
                                        .Connection = conn.Conn,
                                        .CommandType = System.Data.CommandType.StoredProcedure,
                                        .CommandTimeout = cacheExpiryItem.QueryTimeout,
                                        .CommandText = cacheExpiryItem.ProcName
                                    }
                            cmd.Parameters.AddRange(.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd
                            ' BeginLoadData and EndLoadData suspend notifications, index
                            ' maintenance and constraints while Fill loads the rows.
                            table.BeginLoadData()
                            adapter.Fill(table)
                            table.EndLoadData()
                            ' Row cap: with MaxRows 500 and 620 rows returned, IsMaxRows is set
                            ' and only the first 500 rows are kept and cached. With exactly 500
                            ' rows nothing is trimmed and the flag stays off.
                            If table.Rows.Count > .MaxRows Then
                                .IsMaxRows = True
                                table = table.AsEnumerable.Take(.MaxRows).CopyToDataTable
                            End If
                            .MasterData = table
                            ' Reached only after the query succeeds, so a failed query never
                            ' leaves an entry in the cache.
                            CacheItemList.Add(cacheExpiryItem)
                            .Finalise(cacheUsername, ticks, Nothing, Nothing, Nothing, False)
                        Catch sqlex As SqlClient.SqlException
                            .Finalise(cacheUsername, ticks, Nothing, Nothing, sqlex, False)
                        Catch ex As Exception
                            .Finalise(cacheUsername, ticks, Nothing, ex, Nothing, False)
                        Finally
                            ' The connection and the adapter are released whether or not the query
                            ' succeeded.
                            conn?.CloseConn()
                            conn.Dispose()
                            adapter.Dispose()
                        End Try
                        ' A failed query returns at once, skipping the max-rows callback and
                        ' ApplyLinq.
                        If Not .Success Then
                            Return cacheExpiryItem
                        End If
                    End With
                End If

                ' Also raised for cached hits, because IsMaxRows is stored on the cached item
                ' itself.
                If cacheExpiryItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheExpiryItem)
                End If

                ' The caller's WebUID is handed to ApplyLinq, which produces the value that is
                ' returned.
                Return cacheExpiryItem.ApplyLinq(WebUID)

            Finally
                ' Runs on every exit, including the early security returns made before any
                ' hourglass was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try


        End Function

        ''' <summary>
        ''' Returns a ProcResult whose ReturnValue is the TaxTripID handed back through the
        ''' InputOutput parameter. Failures in the procedure call are recorded on it rather than
        ''' thrown.
        ''' </summary>
        Public Function [Save](TaxTripID As Integer?, TaxReturnID As Integer?, TSJTypeID As Integer?, ArrivalDate As Date?, DepartureDate As Date?, WorkingDays As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

            Dim sqlparams As New List(Of SqlClient.SqlParameter)
            Dim cacheUsername As String = Nothing
            ' Set when a TaxTripID is supplied. It decides whether the stored row is read for
            ' comparison, configures the change log helper and picks the change type value that is
            ' logged.
            Dim TaxTrip_Insert As Boolean = TaxTripID.HasValue
            ' Default taken from RENNONOR. A resolved WebUID user's own setting replaces it below.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' InputOutput, so the procedure can hand back the row's id; it is read back below
                ' by the name @TaxTripID.
                sqlparams.Add(ParameterHelper.CreateParameter("TaxTripID", SqlDbType.Int, ParameterDirection.InputOutput, TaxTripID))
                sqlparams.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                sqlparams.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                sqlparams.Add(ParameterHelper.CreateParameter("ArrivalDate", SqlDbType.Date, ParameterDirection.Input, ArrivalDate))
                sqlparams.Add(ParameterHelper.CreateParameter("DepartureDate", SqlDbType.Date, ParameterDirection.Input, DepartureDate))
                sqlparams.Add(ParameterHelper.CreateParameter("WorkingDays", SqlDbType.Int, ParameterDirection.Input, WorkingDays))
                sqlparams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim procRes As New ProcResult With
                    {.ProcName = "usp_SaveTaxTrip",
                        .RootName = "TaxTrip",
                        .Parameters = sqlparams,
                        .ProcType = Enums.ProcType.SAVE
                    }

                ' Same gate as Get: with row security on, a call without WebUID is finalised with
                ' the last flag set and nothing is written.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    procRes.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procRes
                Else
                    If WebUID.HasValue Then
                        Dim cacheUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                        If Not cacheUser.Success Then
                            procRes.Finalise(cacheUsername, Nothing, cacheUser.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procRes
                        End If

                        cacheUsername = cacheUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        ' As in Delete, the user's own setting replaces the RENNONOR default for
                        ' writing a change log.
                        hasChangeLog = cacheUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                        ' The user must pass the role check and then the row check for ClientID. A
                        ' failed or empty result from either one returns before the procedure
                        ' runs. With row security off and no WebUID, both checks are skipped.
                        Dim cacheRoleSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cacheUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                        If Not cacheRoleSecurity.Success Then
                            procRes.Finalise(cacheUsername, Nothing, cacheRoleSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procRes
                        End If
                        If GeneralHelpers.IsEmpty(cacheRoleSecurity.Data) Then
                            procRes.Finalise(cacheUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return procRes
                        End If

                        Dim cacheRowSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                        If Not cacheRowSecurity.Success Then
                            procRes.Finalise(cacheUsername, Nothing, cacheRowSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procRes
                        End If
                        If GeneralHelpers.IsEmpty(cacheRowSecurity.Data) Then
                            procRes.Finalise(cacheUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                            Return procRes
                        End If

                    End If
                End If

                ' The hourglass is shown only after the security checks have passed.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Collects field differences. Its HasChanges and ChangeText decide whether a
                ' change log is written after the save and what it says.
                Dim clh As New ChangeLogHelper(TaxTrip_Insert, False, False)

                Dim cache As CacheItem = Nothing
                Dim tcacheTaxTripID As Integer?
                Dim tcacheTaxReturnID As Integer?
                Dim tcacheTSJTypeID As Integer?
                Dim tcacheArrivalDate As Date?
                Dim tcacheDepartureDate As Date?
                Dim tcacheWorkingDays As Integer?

                If hasChangeLog Then

                    ' The stored row is read only when a TaxTripID was supplied. Otherwise every
                    ' tcache value stays Nothing and each supplied field compares as new. A failed
                    ' read stops the save before the procedure runs.
                    If TaxTrip_Insert Then
                        cache = RENNONOR.DataLayer.TaxTrip.Get(TaxTripID, WebUID)
                        If Not cache.Success Then
                            procRes.Finalise(Nothing, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procRes
                        End If
                        If GeneralHelpers.IsNotEmpty(cache.Data) Then
                            tcacheTaxTripID = cache.Data.Rows(0).Field(Of Integer?)(Fields.TAXTRIPID)
                            tcacheTaxReturnID = cache.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            tcacheTSJTypeID = cache.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                            tcacheArrivalDate = cache.Data.Rows(0).Field(Of Date?)(Fields.ARRIVALDATE)
                            tcacheDepartureDate = cache.Data.Rows(0).Field(Of Date?)(Fields.DEPARTUREDATE)
                            tcacheWorkingDays = cache.Data.Rows(0).Field(Of Integer?)(Fields.WORKINGDAYS)
                        End If
                    End If

                    clh.Compare("TaxTripID", TaxTripID, tcacheTaxTripID, Nothing, Nothing, False)
                    clh.Compare("TaxReturnID", TaxReturnID, tcacheTaxReturnID, Nothing, Nothing, False)
                    ' Both sides of this comparison are also resolved to TSJType display names by
                    ' separate lookups. A missing row gives Nothing through SafeRows(0)?.
                    clh.Compare("Taxpayer/Spouse/Joint", TSJTypeID, tcacheTSJTypeID, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(tcacheTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(tcacheTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                    clh.Compare("US Arrival Date", ArrivalDate, tcacheArrivalDate, Nothing, Nothing, True)
                    clh.Compare("Non-US Landing Date", DepartureDate, tcacheDepartureDate, Nothing, Nothing, True)
                    clh.Compare("Working Days", WorkingDays, tcacheWorkingDays, Nothing, Nothing, False)
                End If

                Dim conn As New Connection
                Dim ticks As Long = Date.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    Dim cmd As New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxTrip),
                        .CommandText = procRes.ProcName
                    }
                    cmd.Parameters.AddRange(sqlparams.ToArray)
                    cmd.ExecuteNonQuery()
                    ' A call that completes but leaves @TaxTripID as DBNull still counts as a
                    ' failure: the exception is finalised by the Catch below.
                    If cmd.Parameters("@TaxTripID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxTripID")
                    Else
                        procRes.ReturnValue = cmd.Parameters("@TaxTripID").Value
                    End If
                    ' Outside the web context, the save is also recorded against usp_SaveTaxTrip
                    ' through DBWebCacheExpiry.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxTrip)
                    procRes.Finalise(cacheUsername, ticks, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlClient.SqlException
                    procRes.Finalise(cacheUsername, ticks, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    procRes.Finalise(cacheUsername, ticks, Nothing, ex, Nothing, False)
                Finally
                    ' Called on every outcome, and before the change log block below.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If hasChangeLog AndAlso procRes.Success AndAlso clh.HasChanges Then
                        ' The change log is written only when logging is on, the save succeeded
                        ' and at least one field changed. The saved row is read back by the
                        ' returned id to get its full name and tax return for the entry.
                        Dim cache1 As CacheItem = RENNONOR.DataLayer.TaxTrip.Get(procRes.ReturnValue, WebUID)
                        tcacheTaxReturnID = cache1.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                        Dim cacheFullName As String = Nothing
                        If tcacheTaxReturnID.HasValue Then
                            ' The tax return's full name is looked up only when the read-back row
                            ' has a tax return id; otherwise it stays Nothing.
                            cacheFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(tcacheTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                        End If
                        ' The change type value depends on TaxTrip_Insert. The entry is keyed to
                        ' the returned id under the TaxTrip change log key.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(TaxTrip_Insert, 2, 1), clh.ChangeText, procRes.ReturnValue, cache1.Data.SafeRows(0)?.Field(Of String)(Fields.TAXTRIPFULLNAME), tcacheTaxReturnID, cacheFullName, Enums.DBChangeLogKey.TaxTrip, WebUID, Nothing, Nothing)
                    End If
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return procRes

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one trip by id behind the same security gate as Save. When logging is on, the
        ''' change log records the row's old values, which are read before the delete runs.
        ''' </summary>
        Public Function [Delete](TaxTripID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult

            Dim sqlparams As New List(Of SqlClient.SqlParameter)
            Dim cacheUsername As String = Nothing
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                sqlparams.Add(ParameterHelper.CreateParameter("TaxTripID", SqlDbType.Int, ParameterDirection.Input, TaxTripID))
                sqlparams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim procRes As New ProcResult With
                    {.ProcName = "usp_DeleteTaxTrip",
                        .RootName = "TaxTrip",
                        .Parameters = sqlparams,
                        .ProcType = Enums.ProcType.DELETE
                    }

                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    procRes.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procRes
                Else
                    If WebUID.HasValue Then
                        Dim cacheUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                        If Not cacheUser.Success Then
                            procRes.Finalise(cacheUsername, Nothing, cacheUser.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procRes
                        End If

                        cacheUsername = cacheUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        ' As in Save, this user setting replaces the RENNONOR default for whether a
                        ' change log is written.
                        hasChangeLog = cacheUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                        Dim cacheRoleSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cacheUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                        If Not cacheRoleSecurity.Success Then
                            procRes.Finalise(cacheUsername, Nothing, cacheRoleSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procRes
                        End If
                        If GeneralHelpers.IsEmpty(cacheRoleSecurity.Data) Then
                            procRes.Finalise(cacheUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return procRes
                        End If

                        Dim cacheRowSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                        If Not cacheRowSecurity.Success Then
                            procRes.Finalise(cacheUsername, Nothing, cacheRowSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procRes
                        End If
                        If GeneralHelpers.IsEmpty(cacheRowSecurity.Data) Then
                            procRes.Finalise(cacheUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                            Return procRes
                        End If

                    End If
                End If

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Set up for a delete. Every Compare below passes Nothing as the new value, so
                ' each stored field is recorded against an empty one.
                Dim clh As New ChangeLogHelper(False, True, False)

                Dim cache As CacheItem = Nothing
                Dim tcacheTaxReturnID As Integer?
                Dim tcacheFullName As String = Nothing
                Dim tcacheTaxTripID As Integer?
                Dim tcacheTaxReturnID1 As Integer?
                Dim tcacheTSJTypeID As Integer?
                Dim tcacheArrivalDate As Date?
                Dim tcacheDepartureDate As Date?
                Dim tcacheWorkingDays As Integer?

                If hasChangeLog Then

                    ' Must run before the procedure, because the row no longer exists afterwards.
                    ' A failed read stops the delete.
                    cache = RENNONOR.DataLayer.TaxTrip.Get(TaxTripID, WebUID)
                    If Not cache.Success Then
                        procRes.Finalise(Nothing, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procRes
                    End If

                    ' The tax return id and its full name are kept for the change log entry. With
                    ' no stored row, both stay Nothing.
                    tcacheTaxReturnID = cache.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If tcacheTaxReturnID.HasValue Then
                        tcacheFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(tcacheTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If

                    ' With no stored row nothing is compared and no change log is written below,
                    ' but the procedure still runs.
                    If GeneralHelpers.IsNotEmpty(cache.Data) Then

                        tcacheTaxTripID = cache.Data.Rows(0).Field(Of Integer?)(Fields.TAXTRIPID)
                        tcacheTaxReturnID1 = cache.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        tcacheTSJTypeID = cache.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                        tcacheArrivalDate = cache.Data.Rows(0).Field(Of Date?)(Fields.ARRIVALDATE)
                        tcacheDepartureDate = cache.Data.Rows(0).Field(Of Date?)(Fields.DEPARTUREDATE)
                        tcacheWorkingDays = cache.Data.Rows(0).Field(Of Integer?)(Fields.WORKINGDAYS)

                        clh.Compare("TaxTripID", Nothing, tcacheTaxTripID, Nothing, Nothing, False)
                        clh.Compare("TaxReturnID", Nothing, tcacheTaxReturnID1, Nothing, Nothing, False)
                        ' Only the old TSJType is resolved to a display name, since the new side
                        ' is always Nothing.
                        clh.Compare("Taxpayer/Spouse/Joint", Nothing, tcacheTSJTypeID, Nothing, If(tcacheTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(tcacheTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                        clh.Compare("US Arrival Date", Nothing, tcacheArrivalDate, Nothing, Nothing, True)
                        clh.Compare("Non-US Landing Date", Nothing, tcacheDepartureDate, Nothing, Nothing, True)
                        clh.Compare("Working Days", Nothing, tcacheWorkingDays, Nothing, Nothing, False)

                    End If

                End If

                ' Opened only after every check and change log read has passed; its ticks time the
                ' procedure call itself.
                Dim conn As New Connection
                Dim ticks As Long = Date.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    Dim cmd As New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxTrip),
                        .CommandText = procRes.ProcName
                    }
                    cmd.Parameters.AddRange(sqlparams.ToArray)
                    cmd.ExecuteNonQuery()
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxTrip)
                    ' AndAlso keeps cache.Data from being read when logging is off and cache is
                    ' still Nothing. The entry is written only after ExecuteNonQuery returns, so a
                    ' procedure error skips it.
                    If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(cache.Data) Then
                        ' Logged as a delete under the old TaxTripID and full name, together with
                        ' the tax return values captured before the delete.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, clh.ChangeText, tcacheTaxTripID, cache.Data.Rows(0).Field(Of String)(Fields.TAXTRIPFULLNAME), tcacheTaxReturnID, tcacheFullName, Enums.DBChangeLogKey.TaxTrip, WebUID, Nothing, Nothing)
                    End If
                    procRes.Finalise(cacheUsername, ticks, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlClient.SqlException
                    procRes.Finalise(cacheUsername, ticks, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    procRes.Finalise(cacheUsername, ticks, Nothing, ex, Nothing, False)
                Finally
                    ' Called on every outcome, as in Save.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return procRes

            Finally
                ' Hides the hourglass on every exit, including the early security returns.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
