' Reads, saves and deletes tax dependent provider records through three stored procedures, keeping
' read results in a per-instance in-memory cache. [Get] checks row security and the calling user,
' prunes expired cache entries, then either reuses a matching cached item or runs
' usp_GetTaxDependentProvider, caps the rows, stores the item and returns it through ApplyLinq.
' Save and Delete share the same gate of user lookup, role check and row check. They can build
' change-log text from old and new values, run their procedure on a fresh connection, then expire
' related caches. [Get], Save and Delete each stamp RENNONOR.LastActivityDateTime on entry and
' hide the hourglass in an outer Finally, so the hide runs on every return path.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.TaxDependentProvider
''' <summary>
''' Holds the connection credentials and the cache list; CacheItemList is an instance property, so
''' each API instance keeps its own cache.
''' </summary>
Public Class API

    ''' <summary>
    ''' Passed to Connection.OpenConn on every database call; each call opens and closes its own
    ''' connection rather than holding one open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Cache of items loaded by [Get]. The BlockingCollection lets [Get] rotate entries with
    ''' TryTake and Add while pruning. Items enter only after a successful fill, and expired ones
    ''' are dropped at the start of the next [Get] call.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxDependentProvider"

    ''' <summary>
    ''' True only when exactly one cached item has this CacheItemID; zero matches and duplicate IDs
    ''' both give False. [Get] sets CacheItemID from DateTime.Now.Ticks, so two items loaded in the
    ''' same tick would share an ID and make this False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Only stores the credentials; no connection is opened and nothing is loaded until a method is
    ''' called.
    ''' </summary>
    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Returns the cached or freshly queried TaxDependentProvider rows for an optional ID, checked
    ''' against the user identified by WebUID when one is given.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxDependentProviderID As Int32? = Nothing,
               Optional ByVal WebUID As Int32? = Nothing) As CacheItem

        ' Built for the requested ID up front so that every early return still hands back a
        ' finalised item; it is replaced by a cached item when one matches.
        Dim ci As New CacheItem(TaxDependentProviderID)
        Dim strCompositeUserName As String = Nothing

        ci.ProcName = "usp_GetTaxDependentProvider"
        ci.RootName = "TaxDependentProvider"
        ci.RootDisplayName = "TaxDependentProvider"

        ' Stamped before any check, so refused and failed calls also count as activity.
        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' With row security on, a call without WebUID is refused before any database work;
            ' Finalise gets True as its last argument and no user, timing or error.
            If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ci
            End If

            If WebUID.HasValue Then
                ' Looks up the calling user; on failure its ExtendedErrorMessage becomes this
                ' item's error. On success the first row is read directly, so a successful lookup
                ' is expected to return at least one row.
                Dim ciUser As TELRAREL.Common.DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not ciUser.Success Then
                    ci.Finalise(strCompositeUserName, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ci
                Else
                    ' The composite user name is passed to every later Finalise call; before this
                    ' line it is still Nothing.
                    strCompositeUserName = ciUser.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Prunes expired entries. Count is read once when the loop starts, so each pass takes
            ' one item and puts it back only if it has not expired. BlockingCollection defaults to
            ' a FIFO queue, so with three items of which one has expired, three passes move the
            ' two live ones to the back and the list ends with two. A failed TryTake, which can
            ' happen if another thread emptied the list, just skips that pass.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry first, so when several live items match the same ID the most recently
            ' loaded one is reused. Both branches apply the same ExactMatch test on the ID, so
            ' IsMaxRows does not change which item is picked.
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

                If item.IsMaxRows Then
                    If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxDependentProviderID, TaxDependentProviderID) Then
                        ci = item
                        Exit For
                    End If
                Else
                    If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxDependentProviderID, TaxDependentProviderID) Then
                        ci = item
                        Exit For
                    End If
                End If

            Next

            ' The database is queried only when the chosen item holds no MasterData; a matched
            ' cached item keeps its table and goes straight to the max-rows handling and
            ' ApplyLinq.
            If ci.MasterData Is Nothing Then

                ' Ticks supply the identifier that CacheExists looks up; timeout, cache lifetime
                ' and row cap each come from the data layer settings for this procedure.
                ci.CacheItemID = DateTime.Now.Ticks
                ci.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxDependentProvider)
                ci.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxDependentProvider)
                ci.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxDependentProvider)

                Dim dbConn As New TELRAREL.Common.DAL.Framework.Connection
                Dim sqlConnection As Microsoft.Data.SqlClient.SqlConnection
                Dim sqlComm As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDA As New SqlDataAdapter
                Dim dtFromSQL As New DataTable
                ' Start time in ticks, passed to Finalise with the outcome.
                Dim dblBegin As Long = DateTime.Now.Ticks

                ci.Parameters = ci.SQLParameters

                Try

                    ' The hourglass is shown only on this database path; the outer Finally hides
                    ' it on every path, including a cache hit where it was never shown.
                    TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception carrying ConnectionError, so it
                    ' lands in the general Catch and is finalised like any other failure.
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    sqlConnection = dbConn.Conn
                    sqlComm = New SqlCommand

                    With sqlComm
                        .Connection = sqlConnection
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = ci.QueryTimeout
                        .CommandText = ci.ProcName
                    End With

                    sqlComm.Parameters.AddRange(ci.SQLParameters.ToArray())
                    sqlDA.SelectCommand = sqlComm
                    ' BeginLoadData and EndLoadData suspend notifications, index maintenance and
                    ' constraint checks while Fill loads rows, then turn them back on.
                    dtFromSQL.BeginLoadData()

                    sqlDA.Fill(dtFromSQL)

                    dtFromSQL.EndLoadData()

                    ' Caps the result at MaxRows. With a cap of 500 and 620 rows returned, the
                    ' first 500 rows are copied into a new table and IsMaxRows is set, which later
                    ' triggers HandleDALIsMaxRows. If MaxRows has no value the lifted comparison
                    ' yields Nothing, which If treats as False, so no cap applies.
                    If dtFromSQL.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dtFromSQL = dtFromSQL.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable
                    End If

                    ci.MasterData = dtFromSQL

                    ' Only a successfully filled item is cached; an exception jumps past this
                    ' line, so failures are never stored and the next call queries the database
                    ' again.
                    CacheItemList.Add(ci)

                    ci.Finalise(strCompositeUserName, dblBegin, Nothing, Nothing, Nothing, False)

                Catch exSQL As SqlException
                    ci.Finalise(strCompositeUserName, dblBegin, Nothing, Nothing, exSQL, False)
                Catch ex As Exception
                    ci.Finalise(strCompositeUserName, dblBegin, Nothing, ex, Nothing, False)
                Finally
                    If dbConn IsNot Nothing Then
                        dbConn.CloseConn()
                    End If
                    dbConn.Dispose()
                    sqlDA.Dispose()
                End Try

                ' A failed query returns at once, skipping the max-rows handler and ApplyLinq.
                If Not ci.Success Then
                    Return ci
                End If

            End If

            ' Fires for fresh and cached items alike, so the handler runs each time a truncated
            ' item is returned, not only when it is first loaded.
            If ci.IsMaxRows Then
                TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
            End If

            ' The caller receives whatever ApplyLinq produces for WebUID, not the cached item
            ' itself.
            Return ci.ApplyLinq(WebUID)
        Finally
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
    ''' <summary>
    ''' Inserts when TaxDependentProviderID is Nothing and updates otherwise; the returned
    ''' ProcResult carries in ReturnValue the ID the procedure reports back. ClientID is used only
    ''' for the row-security check and is not sent to the procedure.
    ''' </summary>
    Public Function Save(ByVal TaxDependentProviderID As Int32?,
                ByVal TaxReturnID As Int32?,
                ByVal TSJTypeID As Int32?,
                ByVal ProviderTypeID As Int32?,
                ByVal ProviderName As String,
                ByVal ProviderAddressID As Int32?,
                ByVal ProviderRef As String,
                ByVal WebUID As Int32?,
                Optional ByVal ClientID As Int32? = Nothing) As TELRAREL.Common.DAL.Framework.ProcResult

        Dim pr As New TELRAREL.Common.DAL.Framework.ProcResult
        Dim lstSQLParameters As New List(Of SqlParameter)
        Dim strCompositeUserName As String = Nothing
        ' Whether this is an update depends only on the caller passing an ID.
        Dim blnIsUpdate As Boolean = TaxDependentProviderID.HasValue
        ' Global change-log setting, replaced below by the calling user's own HASCHANGELOG flag
        ' when WebUID is given.
        Dim blnHasChangeLog As Boolean = TELRAREL.Common.Helpers.RENNONOR.HasChangeLog

        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Sent as InputOutput so the procedure can hand back the ID, which matters on insert;
            ' it is read back by name after ExecuteNonQuery.
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxDependentProviderID", SqlDbType.Int, ParameterDirection.InputOutput, TaxDependentProviderID))
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProviderTypeID", SqlDbType.Int, ParameterDirection.Input, ProviderTypeID))
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProviderName", SqlDbType.VarChar, ParameterDirection.Input, ProviderName))
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProviderAddressID", SqlDbType.Int, ParameterDirection.Input, ProviderAddressID))
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProviderRef", SqlDbType.VarChar, ParameterDirection.Input, ProviderRef))
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            pr.ProcName = "usp_SaveTaxDependentProvider"
            pr.RootName = "TaxDependentProvider"
            pr.Parameters = lstSQLParameters
            pr.ProcType = Enums.ProcType.SAVE

            ' Same refusal as in [Get]: row security without a WebUID stops here, after the
            ' parameters are set on pr but before any database call.
            If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return pr
            End If

            If WebUID.HasValue Then
                Dim crc As TELRAREL.Common.DAL.Framework.CacheItem

                Dim ciUser As TELRAREL.Common.DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not ciUser.Success Then
                    pr.Finalise(strCompositeUserName, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                Else
                    strCompositeUserName = ciUser.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' From here on the user's own change-log flag decides whether old values are
                    ' read and a log entry is written.
                    blnHasChangeLog = ciUser.Data.Rows(0).Field(Of Boolean)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                End If


                ' Role check with the fixed value 561 and the user's role ID. An empty result, not
                ' only a failed call, means the user may not edit.
                crc = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ciUser.Data.Rows(0).Field(Of Integer)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))

                If Not crc.Success Then
                    pr.Finalise(strCompositeUserName, Nothing, crc.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                Else
                    If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(crc.Data) Then
                        pr.Finalise(strCompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return pr
                    End If
                End If

                ' Row check for ClientID and the user. The role check and then the row check must
                ' both pass; the first failure or empty result ends the call with its message.
                crc = TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                If Not crc.Success Then
                    pr.Finalise(strCompositeUserName, Nothing, crc.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                Else
                    If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(crc.Data) Then
                        pr.Finalise(strCompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return pr
                    End If
                End If

            End If

            ' Shown only after every check has passed, so refused calls never show the hourglass.
            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' Built with the update flag; Delete passes False for this flag and True for the
            ' second.
            Dim cl As New TELRAREL.Common.DAL.Helpers.ChangeLogHelper(blnIsUpdate, False, False)
            Dim ciTaxDependentProvider As CacheItem = Nothing
            Dim intTaxReturnID? As Integer = Nothing
            Dim strTaxReturnFullName As String = Nothing
            Dim intTaxDependentProviderID? As Integer = Nothing
            Dim intTaxReturnID_ As Integer? = Nothing
            Dim intTSJTypeID? As Integer = Nothing
            Dim intProviderTypeID? As Integer = Nothing
            Dim strProviderName As String = Nothing
            Dim intProviderAddressID? As Integer = Nothing
            Dim strProviderRef As String = Nothing

            ' Old values are read before the save, so they reflect the record as it was, and only
            ' for an update with change logging on; on insert they all stay Nothing.
            If blnHasChangeLog AndAlso blnIsUpdate Then
                ciTaxDependentProvider = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.Get(TaxDependentProviderID, WebUID)

                If Not ciTaxDependentProvider.Success Then
                    pr.Finalise(Nothing, Nothing, ciTaxDependentProvider.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                Else

                    ' An empty result leaves every old value Nothing, the same as an insert.
                    If TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(ciTaxDependentProvider.Data) Then


                        intTaxDependentProviderID = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.TAXDEPENDENTPROVIDERID)
                        intTaxReturnID_ = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.TAXRETURNID)
                        intTSJTypeID = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.TSJTYPEID)
                        intProviderTypeID = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.PROVIDERTYPEID)
                        strProviderName = ciTaxDependentProvider.Data.Rows(0).Field(Of String)(Fields.PROVIDERNAME)
                        intProviderAddressID = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.PROVIDERADDRESSID)
                        strProviderRef = ciTaxDependentProvider.Data.Rows(0).Field(Of String)(Fields.PROVIDERREF)

                    End If

                End If
            End If

            ' Each Compare gets a label, the new and old values, and for lookup fields the display
            ' names of both. A name is fetched only when its ID has a value, and SafeRows(...,
            ' 0)?. turns a missing lookup row into Nothing instead of an error.
            If blnHasChangeLog Then
                cl.Compare("TaxDependentProviderID", TaxDependentProviderID, intTaxDependentProviderID, Nothing, Nothing, False)
                ' The old tax return ID is held in intTaxReturnID_; intTaxReturnID is filled
                ' separately after the save for the log entry.
                cl.Compare("TaxReturnID", TaxReturnID, intTaxReturnID_, Nothing, Nothing, False)
                cl.Compare("Paid By", TSJTypeID, intTSJTypeID, If(TSJTypeID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), Nothing), If(intTSJTypeID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType.Get(intTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), Nothing), False)
                cl.Compare("Provider Type", ProviderTypeID, intProviderTypeID, If(ProviderTypeID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProviderType.Get(ProviderTypeID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.ProviderType.Fields.PROVIDERTYPENAME), Nothing), If(intProviderTypeID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProviderType.Get(intProviderTypeID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.ProviderType.Fields.PROVIDERTYPENAME), Nothing), False)
                cl.Compare("Provider", ProviderName, strProviderName, Nothing, Nothing, False)
                cl.Compare("Provider Address", ProviderAddressID, intProviderAddressID, If(ProviderAddressID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.Get(ProviderAddressID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.Address.Fields.FULLADDRESS), Nothing), If(intProviderAddressID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.Get(intProviderAddressID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.Address.Fields.FULLADDRESS), Nothing), False)
                cl.Compare("EIN / SSN", ProviderRef, strProviderRef, Nothing, Nothing, False)

            End If

            Dim dbConn As New TELRAREL.Common.DAL.Framework.Connection
            Dim sqlConnection As Microsoft.Data.SqlClient.SqlConnection
            Dim sqlComm As Microsoft.Data.SqlClient.SqlCommand
            Dim dblBegin As Long = DateTime.Now.Ticks

            Try

                If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(dbConn.ConnectionError)
                End If

                sqlConnection = dbConn.Conn
                sqlComm = New SqlCommand

                With sqlComm
                    .Connection = sqlConnection
                    .CommandType = CommandType.StoredProcedure
                    ' The timeout is fetched for the save procedure here rather than being stored
                    ' on pr.
                    .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxDependentProvider)
                    .CommandText = pr.ProcName
                End With

                sqlComm.Parameters.AddRange(lstSQLParameters.ToArray())
                sqlComm.ExecuteNonQuery()

                ' The lookup by "@TaxDependentProviderID" relies on CreateParameter having given
                ' the parameter that name. A DBNull output is thrown as an exception and so
                ' finalised as a failure, even though the procedure itself ran.
                If sqlComm.Parameters("@TaxDependentProviderID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxDependentProviderID")
                Else
                    pr.ReturnValue = CType(sqlComm.Parameters("@TaxDependentProviderID").Value, Integer)
                    ' Outside web mode the change is recorded through DBWebCacheExpiry.Save for
                    ' this procedure, only after an ID came back.
                    If Not TELRAREL.Common.Helpers.RENNONOR.IsWeb Then
                        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxDependentProvider)
                    End If
                End If

                pr.Finalise(strCompositeUserName, dblBegin, Nothing, Nothing, Nothing, False)

            Catch exSQL As SqlException
                pr.Finalise(strCompositeUserName, dblBegin, Nothing, Nothing, exSQL, False)
            Catch ex As Exception
                pr.Finalise(strCompositeUserName, dblBegin, Nothing, ex, Nothing, False)
            Finally

                ' Runs on success and failure alike, so related caches are expired even when the
                ' save threw.
                CacheExpiry.ExpireSaveRelatedCache()

                ' Written only for a successful save with detected changes. The saved row is read
                ' back by ReturnValue to get its full name and tax return, which also works for an
                ' insert because the new ID is now known. The entry type argument is 2 for an
                ' update and 1 for an insert.
                If blnHasChangeLog AndAlso pr.Success AndAlso cl.HasChanges Then
                    Dim ciTaxDependentProviderParent As CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.Get(pr.ReturnValue, WebUID)
                    intTaxReturnID = TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(ciTaxDependentProviderParent.Data, 0)?.Field(Of Int32?)(Fields.TAXRETURNID)
                    If intTaxReturnID.HasValue Then
                        strTaxReturnFullName = TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(intTaxReturnID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(blnIsUpdate, 2, 1), cl.ChangeText, pr.ReturnValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(ciTaxDependentProviderParent.Data, 0)?.Field(Of String)(Fields.TAXDEPENDENTPROVIDERFULLNAME), intTaxReturnID, strTaxReturnFullName, Enums.DBChangeLogKey.TaxDependentProvider, WebUID, Nothing, Nothing)
                End If

                If dbConn IsNot Nothing Then
                    dbConn.CloseConn()
                End If

                dbConn.Dispose()

            End Try


        Finally
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        ' By this point pr has been finalised on every path, and the hourglass has been hidden.
        Return pr


    End Function
    ''' <summary>
    ''' Deletes one record by ID after the same user, role and row checks as Save, logging the
    ''' removed values when change logging is on.
    ''' </summary>
    Public Function Delete(ByVal TaxDependentProviderID As Int32?,
                  Optional ByVal WebUID As Int32? = Nothing,
                  Optional ByVal ClientID As Int32? = Nothing) As TELRAREL.Common.DAL.Framework.ProcResult

        Dim pr As New TELRAREL.Common.DAL.Framework.ProcResult
        Dim lstSQLParameters As New List(Of SqlParameter)
        Dim strCompositeUserName As String = Nothing
        Dim blnHasChangeLog As Boolean = TELRAREL.Common.Helpers.RENNONOR.HasChangeLog

        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Both parameters are plain inputs; nothing is read back from the procedure.
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxDependentProviderID", SqlDbType.Int, ParameterDirection.Input, TaxDependentProviderID))
            lstSQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            pr.ProcName = "usp_DeleteTaxDependentProvider"
            pr.RootName = "TaxDependentProvider"
            pr.Parameters = lstSQLParameters
            pr.ProcType = Enums.ProcType.DELETE

            If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return pr
            End If

            If WebUID.HasValue Then
                Dim crc As TELRAREL.Common.DAL.Framework.CacheItem

                Dim ciUser As TELRAREL.Common.DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not ciUser.Success Then
                    pr.Finalise(strCompositeUserName, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                Else
                    strCompositeUserName = ciUser.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    blnHasChangeLog = ciUser.Data.Rows(0).Field(Of Boolean)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                End If

                crc = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ciUser.Data.Rows(0).Field(Of Integer)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))

                If Not crc.Success Then
                    pr.Finalise(strCompositeUserName, Nothing, crc.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                Else
                    If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(crc.Data) Then
                        pr.Finalise(strCompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return pr
                    End If
                End If

                crc = TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                If Not crc.Success Then
                    pr.Finalise(strCompositeUserName, Nothing, crc.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                Else
                    If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(crc.Data) Then
                        pr.Finalise(strCompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return pr
                    End If
                End If

            End If

            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' Unlike Save, the first flag is always False here and the second is True.
            Dim cl As New TELRAREL.Common.DAL.Helpers.ChangeLogHelper(False, True, False)
            Dim ciTaxDependentProvider As CacheItem = Nothing
            Dim intTaxReturnID? As Integer = Nothing
            Dim strTaxReturnFullName As String = Nothing
            Dim intTaxDependentProviderID? As Integer = Nothing
            Dim intTaxReturnID_ As Integer? = Nothing
            Dim intTSJTypeID? As Integer = Nothing
            Dim intProviderTypeID? As Integer = Nothing
            Dim strProviderName As String = Nothing
            Dim intProviderAddressID? As Integer = Nothing
            Dim strProviderRef As String = Nothing

            ' The record is read before the delete because it is gone afterwards; a failed read
            ' stops the delete entirely.
            If blnHasChangeLog Then

                ciTaxDependentProvider = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.Get(TaxDependentProviderID, WebUID)

                If Not ciTaxDependentProvider.Success Then
                    pr.Finalise(Nothing, Nothing, ciTaxDependentProvider.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                Else
                    ' Read through SafeRows, so when the lookup returns no row both the tax return
                    ' ID and its name stay Nothing.
                    intTaxReturnID = TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(ciTaxDependentProvider.Data, 0)?.Field(Of Int32?)(Fields.TAXRETURNID)
                    If intTaxReturnID.HasValue Then
                        strTaxReturnFullName = TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(intTaxReturnID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    If TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(ciTaxDependentProvider.Data) Then

                        intTaxDependentProviderID = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.TAXDEPENDENTPROVIDERID)
                        intTaxReturnID_ = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.TAXRETURNID)
                        intTSJTypeID = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.TSJTYPEID)
                        intProviderTypeID = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.PROVIDERTYPEID)
                        strProviderName = ciTaxDependentProvider.Data.Rows(0).Field(Of String)(Fields.PROVIDERNAME)
                        intProviderAddressID = ciTaxDependentProvider.Data.Rows(0).Field(Of Int32?)(Fields.PROVIDERADDRESSID)
                        strProviderRef = ciTaxDependentProvider.Data.Rows(0).Field(Of String)(Fields.PROVIDERREF)

                        ' Every field is compared with Nothing as its new value, so the change
                        ' text lists the values being removed; only the old display names are
                        ' looked up.
                        cl.Compare("TaxDependentProviderID", Nothing, intTaxDependentProviderID, Nothing, Nothing, False)
                        cl.Compare("TaxReturnID", Nothing, intTaxReturnID_, Nothing, Nothing, False)
                        cl.Compare("Paid By", Nothing, intTSJTypeID, Nothing, If(intTSJTypeID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType.Get(intTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), Nothing), False)
                        cl.Compare("Provider Type", Nothing, intProviderTypeID, Nothing, If(intProviderTypeID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProviderType.Get(intProviderTypeID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.ProviderType.Fields.PROVIDERTYPENAME), Nothing), False)
                        cl.Compare("Provider", Nothing, strProviderName, Nothing, Nothing, False)
                        cl.Compare("Provider Address", Nothing, intProviderAddressID, Nothing, If(intProviderAddressID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.Get(intProviderAddressID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.Address.Fields.FULLADDRESS), Nothing), False)
                        cl.Compare("EIN / SSN", Nothing, strProviderRef, Nothing, Nothing, False)

                    End If
                End If

            End If

            Dim dbConn As New TELRAREL.Common.DAL.Framework.Connection
            Dim sqlConnection As Microsoft.Data.SqlClient.SqlConnection
            Dim sqlComm As Microsoft.Data.SqlClient.SqlCommand
            Dim dblBegin As Long = DateTime.Now.Ticks

            Try

                If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(dbConn.ConnectionError)
                End If

                sqlConnection = dbConn.Conn
                sqlComm = New SqlCommand

                With sqlComm
                    .Connection = sqlConnection
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxDependentProvider)
                    .CommandText = pr.ProcName
                End With

                sqlComm.Parameters.AddRange(lstSQLParameters.ToArray())
                sqlComm.ExecuteNonQuery()

                ' As in Save, the expiry record is written only outside web mode and only after
                ' the procedure returned without error.
                If Not TELRAREL.Common.Helpers.RENNONOR.IsWeb Then
                    TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxDependentProvider)
                End If

                ' With change logging off, ciTaxDependentProvider is still Nothing, and AndAlso
                ' stops before its Data is touched. Unlike Save, the entry is written inside the
                ' Try, so an exception while logging is caught and finalises pr as a failure.
                If blnHasChangeLog AndAlso TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(ciTaxDependentProvider.Data) Then
                    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, cl.ChangeText, intTaxDependentProviderID, ciTaxDependentProvider.Data.Rows(0).Field(Of String)(Fields.TAXDEPENDENTPROVIDERFULLNAME), intTaxReturnID, strTaxReturnFullName, Enums.DBChangeLogKey.TaxDependentProvider, WebUID, Nothing, Nothing)
                End If

                pr.Finalise(strCompositeUserName, dblBegin, Nothing, Nothing, Nothing, False)

            Catch exSQL As SqlException
                pr.Finalise(strCompositeUserName, dblBegin, Nothing, Nothing, exSQL, False)
            Catch ex As Exception
                pr.Finalise(strCompositeUserName, dblBegin, Nothing, ex, Nothing, False)
            Finally

                ' Expires related caches whether the delete succeeded or not.
                CacheExpiry.ExpireDeleteRelatedCache()

                If dbConn IsNot Nothing Then
                    dbConn.CloseConn()
                End If
                dbConn.Dispose()
            End Try

        Finally
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        Return pr
    End Function
End Class
End Namespace
