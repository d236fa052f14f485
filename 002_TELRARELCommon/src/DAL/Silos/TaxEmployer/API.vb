' Wraps the TaxEmployer stored procedures as a cached read, a save and a delete. Get keeps fetched
' results in a thread-safe collection, drops expired entries on each call, reuses an entry whose
' TaxEmployerID matches exactly, and otherwise runs usp_GetTaxEmployer and stores the new result.
' Save and Delete resolve the caller from WebUID, check role and row security, and build a change
' log of old against new values by reading the current row through the data layer. They then run
' the procedure, expire related cache and write the change log. All three stamp
' RENNONOR.LastActivityDateTime, show the hourglass callback only before database work, hide it in
' an outer Finally, and report failures through Finalise on the result object instead of throwing.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmployer

    ''' <summary>
    ''' One instance owns one cache, so two instances built with the same credentials never see each
    ''' other's cached results.
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Passed to every OpenConn call in Get, Save and Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Holds only items whose fetch succeeded, because Get adds an item just after its table is
        ''' loaded. The default BlockingCollection is backed by a first-in-first-out queue, and the
        ''' housekeeping loop in Get relies on that to visit each item once.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxEmployer"
        ''' <summary>
        ''' Returns True only when exactly one cached item has this CacheItemID. The ID is the tick
        ''' count stamped when the item was fetched, not a TaxEmployerID, so callers must pass the
        ''' CacheItemID of an item they received earlier.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Stores the credentials that each later method uses to open its own connection.
        ''' </summary>
        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' The cache key is TaxEmployerID alone, matched by GeneralHelpers.ExactMatch. WebUID is
        ''' left out of the key and is applied afterwards through ApplyLinq, so one cached table can
        ''' serve several users.
        ''' </summary>
        Public Function [Get](Optional TaxEmployerID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            'Cache variables
            Dim CacheItem As New CacheItem(TaxEmployerID)

            ' These names are set on a new, empty item. If the cache lookup below finds a match,
            ' this item is replaced and discarded.
            CacheItem.ProcName = "usp_GetTaxEmployer"
            CacheItem.RootName = "TaxEmployer"
            CacheItem.RootDisplayName = "TaxEmployer"

            Dim username As String = Nothing

            ' Activity time is updated before any check, so it moves even when the call returns
            ' early.
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Finally hides the hourglass on every exit, including early returns that
            ' happen before it was shown.
            Try

                'Get current user data
                If RENNONOR.IsRowSecurity AndAlso IsNothing(WebUID) Then
                    ' When row security is on and no WebUID is given, this returns the empty item
                    ' without touching the cache or the database. This is the only Finalise call
                    ' in Get whose last argument is True.
                    CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return CacheItem
                End If

                If Not IsNothing(WebUID) Then
                    ' The WebUID is resolved to a user row. A failed lookup is returned with its
                    ' extended error and no data.
                    Dim dbUserSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserSecurity.Success Then
                        CacheItem.Finalise(username, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return CacheItem
                    End If
                    ' Reads the first row without checking the row count, so a successful lookup
                    ' must return at least one row.
                    username = dbUserSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'Housekeeping
                For n = 1 To CacheItemList.Count
                    ' A VB For loop evaluates its bound once, so the loop runs exactly as many
                    ' times as there were items at the start. Each pass removes the oldest item
                    ' and adds it back at the tail only if it has not expired. For example, with
                    ' three items of which one has expired, two passes re-add and one pass drops,
                    ' leaving two items.
                    Dim taken As CacheItem = Nothing
                    ' TryTake can return False if another thread emptied the collection, and that
                    ' pass then does nothing.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'Find required items from the top of the stack
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    'Check for Root ID
                    If item.IsMaxRows Then
                        ' Items are scanned newest expiry first, so the most recent fetch wins
                        ' among duplicates. A truncated item is reused only on an exact
                        ' TaxEmployerID match; otherwise the loop goes straight to the next item.
                        If GeneralHelpers.ExactMatch(item.TaxEmployerID, TaxEmployerID) Then
                            CacheItem = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If

                    ' An untruncated item is reused on the same exact-match rule, and the scan
                    ' stops at the first hit.
                    If GeneralHelpers.ExactMatch(item.TaxEmployerID, TaxEmployerID) Then
                        CacheItem = item
                        Exit For
                    End If
                Next

                ' MasterData is still empty only when no cached item was found, because every item
                ' in the cache had its table assigned before it was added.
                If CacheItem.MasterData Is Nothing Then
                    ' This tick value is what the CacheExists indexer looks up later.
                    CacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry and row limit are each read from data-layer settings keyed
                    ' by this procedure's enum value.
                    CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxEmployer)
                    CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxEmployer)
                    CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxEmployer)

                    Dim DBObj As New Connection
                    Dim AICommand As SqlCommand
                    Dim AIAdapter As New SqlDataAdapter
                    Dim AIDataTable As New DataTable()
                    ' The timestamp is taken before the query runs and is passed to every Finalise
                    ' call below.
                    Dim lSilotimestamp As Long = DateTime.Now.Ticks
                    ' Records the parameters on the item so the result can report the parameters
                    ' it was fetched with.
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try

                        ' The hourglass is shown only on a cache miss. A cache hit never calls the
                        ' database and never shows it.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so that the general Catch
                        ' below finalises it as an error.
                        If Not DBObj.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBObj.ConnectionError)

                        AICommand = New SqlCommand
                        AICommand.Connection = DBObj.Conn
                        AICommand.CommandType = CommandType.StoredProcedure
                        ' The command uses the per-procedure timeout that was just stored on the
                        ' item.
                        AICommand.CommandTimeout = CacheItem.QueryTimeout
                        AICommand.CommandText = CacheItem.ProcName
                        AICommand.Parameters.AddRange(CacheItem.SQLParameters.ToArray())

                        AIAdapter.SelectCommand = AICommand
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads the rows, and EndLoadData restores them.
                        AIDataTable.BeginLoadData()
                        AIAdapter.Fill(AIDataTable)
                        AIDataTable.EndLoadData()

                        ' MaxRows is nullable. If it is Nothing, the comparison yields Nothing,
                        ' which If treats as False, so there is no truncation. Example: with
                        ' MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
                        ' first 500 rows are kept.
                        If AIDataTable.Rows.Count > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            AIDataTable = AIDataTable.AsEnumerable().Take(CacheItem.MaxRows.Value).CopyToDataTable()
                        End If

                        ' Only a fill that reaches this point is cached. Any exception skips the
                        ' Add, so failed fetches are never reused.
                        CacheItem.MasterData = AIDataTable
                        CacheItemList.Add(CacheItem)
                        CacheItem.Finalise(username, lSilotimestamp, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors go in the fifth Finalise argument and all other exceptions in
                        ' the fourth, which lets callers tell them apart.
                        CacheItem.Finalise(username, lSilotimestamp, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        CacheItem.Finalise(username, lSilotimestamp, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released whether or not the fill worked.
                        If DBObj IsNot Nothing Then DBObj.CloseConn()
                        DBObj.Dispose()
                        AIAdapter.Dispose()
                    End Try

                    ' A failed fetch is returned as it is, so neither the max-rows handler nor
                    ' ApplyLinq runs on it.
                    If Not CacheItem.Success Then Return CacheItem

                End If

                ' IsMaxRows stays set on the cached item, so the handler fires on later cache hits
                ' as well as on the first fetch.
                If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
                ' The caller receives whatever ApplyLinq produces for this WebUID, which is where
                ' any per-user narrowing happens after the cache lookup.
                Return CacheItem.ApplyLinq(WebUID)

            Finally
                ' Runs on every exit from Get, including the early returns and the cache-hit path
                ' where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' A missing TaxEmployerID means insert and a present one means update. The key is sent
        ''' InputOutput so the procedure can return the new key on insert. ClientID is used only for
        ''' the row-security check and is not passed to the procedure.
        ''' </summary>
        Public Function Save(ByVal TaxEmployerID As Integer?, ByVal TaxReturnID As Integer?, ByVal EmployerName As String, ByVal TSJTypeID As Integer?, ByVal EmployerAddressID As Integer?, ByVal EmploymentStartDate As Date?, ByVal EmploymentEndDate As Date?, ByVal WebUID As Integer?, ByVal DefaultCurrencyID As Integer?, ByVal EmployerTypeID As Integer?, ByVal OtherEmployerTypeName As String, Optional ClientID As Integer? = Nothing) As ProcResult

            Dim ParameterList As New List(Of SqlParameter)
            Dim UserName As String = Nothing
            ' Decides both the change-log action (insert or update) and whether the original row
            ' is read for comparison.
            Dim IsUpdate As Boolean = TaxEmployerID.HasValue
            ' Starts from the global change-log setting. When a WebUID is given, the user's own
            ' setting replaces it below.
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Copy in parameters
                ParameterList.Add(ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.InputOutput, TaxEmployerID))
                ParameterList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                ParameterList.Add(ParameterHelper.CreateParameter("EmployerName", SqlDbType.VarChar, ParameterDirection.Input, EmployerName))
                ParameterList.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                ParameterList.Add(ParameterHelper.CreateParameter("EmployerAddressID", SqlDbType.Int, ParameterDirection.Input, EmployerAddressID))
                ParameterList.Add(ParameterHelper.CreateParameter("EmploymentStartDate", SqlDbType.Date, ParameterDirection.Input, EmploymentStartDate))
                ParameterList.Add(ParameterHelper.CreateParameter("EmploymentEndDate", SqlDbType.Date, ParameterDirection.Input, EmploymentEndDate))
                ParameterList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                ParameterList.Add(ParameterHelper.CreateParameter("DefaultCurrencyID", SqlDbType.Int, ParameterDirection.Input, DefaultCurrencyID))
                ParameterList.Add(ParameterHelper.CreateParameter("EmployerTypeID", SqlDbType.Int, ParameterDirection.Input, EmployerTypeID))
                ParameterList.Add(ParameterHelper.CreateParameter("OtherEmployerTypeName", SqlDbType.VarChar, ParameterDirection.Input, OtherEmployerTypeName))

                'Create process result
                Dim procResult = New ProcResult With {
                    .ProcName = "usp_SaveTaxEmployer",
                    .RootName = "TaxEmployer",
                    .Parameters = ParameterList,
                    .ProcType = Enums.ProcType.SAVE
                }

                'Get current user data
                If RENNONOR.IsRowSecurity AndAlso IsNothing(WebUID) Then
                    ' Same rule as in Get: with row security on and no WebUID, nothing is saved
                    ' and the result is finalised with the last flag True.
                    procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procResult
                End If

                If Not IsNothing(WebUID) Then
                    Dim dbUserSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserSecurity.Success Then
                        procResult.Finalise(UserName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    UserName = dbUserSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's change-log flag overrides the global default for this call only.
                    HasChangeLog = dbUserSecurity.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    'Check user permissions
                    dbUserSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserSecurity.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    ' The role check above replaces dbUserSecurity. A successful call that returns
                    ' no rows means the user's role is refused.
                    If Not dbUserSecurity.Success Then
                        procResult.Finalise(UserName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    ' An empty result, not a failed call, is what blocks the edit here.
                    If GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                    'Check row security
                    dbUserSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    ' The row-security check above receives ClientID as given, including Nothing
                    ' when the caller omits it.
                    If Not dbUserSecurity.Success Then
                        procResult.Finalise(UserName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    ' An empty row-security result blocks the save before any change log is built
                    ' or the database is written.
                    If GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                End If

                ' The hourglass is shown only after every security check has passed.
                RENNONOR.ShowDALHourGlass?.Invoke()

                'Now create the changelog object populated with the audit trail
                Dim dbChangeLog = New ChangeLogHelper(IsUpdate, False, False)

                'Populate the new change log object if necessary     
                Dim dt As CacheItem = Nothing
                ' All originals start as Nothing. On an insert, or when the original row cannot be
                ' found, every Compare call therefore treats the old value as empty.
                Dim LinkTaxReturnID As Integer? = Nothing
                Dim TaxReturnFullName As String = Nothing
                Dim TaxEmployerID_orig As Integer? = Nothing
                Dim TaxReturnID_orig As Integer? = Nothing
                Dim EmployerName_orig As String = Nothing
                Dim TSJTypeID_orig As Integer? = Nothing
                Dim EmployerAddressID_orig As Integer? = Nothing
                Dim EmploymentStartDate_orig As Date? = Nothing
                Dim EmploymentEndDate_orig As Date? = Nothing
                Dim DefaultCurrencyID_orig As Integer? = Nothing
                Dim EmployerTypeID_orig As Integer? = Nothing
                Dim OtherEmployerTypeName_orig As String = Nothing

                ' The original row is fetched and compared only when change logging is on, which
                ' avoids extra reads otherwise.
                If HasChangeLog Then

                    'Fetch the original data if present
                    If IsUpdate Then

                        'get the original data from the procedure, as a record before update item
                        dt = RENNONOR.DataLayer.TaxEmployer.Get(TaxEmployerID, WebUID)
                        ' The current row is read through the data layer before the save. If that
                        ' read fails, the save is abandoned and the database is not written.
                        If Not dt.Success Then
                            procResult.Finalise(Nothing, Nothing, dt.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procResult
                        End If
                        ' If no row comes back, the originals stay Nothing and the log records
                        ' every field as newly set.
                        If GeneralHelpers.IsNotEmpty(dt.Data) Then
                            TaxEmployerID_orig = dt.Data.Rows(0).Field(Of Integer?)(Fields.TAXEMPLOYERID)
                            TaxReturnID_orig = dt.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            EmployerName_orig = dt.Data.Rows(0).Field(Of String)(Fields.EMPLOYERNAME)
                            TSJTypeID_orig = dt.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                            EmployerAddressID_orig = dt.Data.Rows(0).Field(Of Integer?)(Fields.EMPLOYERADDRESSID)
                            EmploymentStartDate_orig = dt.Data.Rows(0).Field(Of Date?)(Fields.EMPLOYMENTSTARTDATE)
                            EmploymentEndDate_orig = dt.Data.Rows(0).Field(Of Date?)(Fields.EMPLOYMENTENDDATE)
                            DefaultCurrencyID_orig = dt.Data.Rows(0).Field(Of Integer?)(Fields.DEFAULTCURRENCYID)
                            EmployerTypeID_orig = dt.Data.Rows(0).Field(Of Integer?)(Fields.EMPLOYERTYPEID)
                            OtherEmployerTypeName_orig = dt.Data.Rows(0).Field(Of String)(Fields.OTHEREMPLOYERTYPENAME)
                        End If
                    End If

                    'Populate the change log
                    dbChangeLog.Compare("TaxEmployerID", TaxEmployerID, TaxEmployerID_orig, Nothing, Nothing, False)
                    ' Compare takes a label, the new value, the old value, the new display text
                    ' and the old display text. The last flag is True only for the two date
                    ' fields.
                    dbChangeLog.Compare("TaxReturnID", TaxReturnID, TaxReturnID_orig, Nothing, Nothing, False)
                    dbChangeLog.Compare("Employer Name", EmployerName, EmployerName_orig, Nothing, Nothing, False)
                    ' Lookup fields resolve their IDs to readable names, with one data-layer call
                    ' for each side that has a value. A missing row yields Nothing through the
                    ' null-conditional access, not an error.
                    dbChangeLog.Compare("Employer Of", TSJTypeID, TSJTypeID_orig,
                                        If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                        If(TSJTypeID_orig.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID_orig, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                        False)
                    dbChangeLog.Compare("Employer Address", EmployerAddressID, EmployerAddressID_orig,
                                        If(EmployerAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(EmployerAddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing),
                                        If(EmployerAddressID_orig.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(EmployerAddressID_orig, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing),
                                        False)
                    dbChangeLog.Compare("Employment Start Date", EmploymentStartDate, EmploymentStartDate_orig, Nothing, Nothing, True)
                    dbChangeLog.Compare("Employment End Date", EmploymentEndDate, EmploymentEndDate_orig, Nothing, Nothing, True)
                    dbChangeLog.Compare("Default Currency", DefaultCurrencyID, DefaultCurrencyID_orig,
                                        If(DefaultCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(DefaultCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing),
                                        If(DefaultCurrencyID_orig.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(DefaultCurrencyID_orig, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing),
                                        False)
                    dbChangeLog.Compare("Employer Type", EmployerTypeID, EmployerTypeID_orig,
                                        If(EmployerTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.EmployerType.Get(EmployerTypeID, WebUID).Data, 0)?.Field(Of String)(EmployerType.Fields.EMPLOYERTYPENAME), Nothing),
                                        If(EmployerTypeID_orig.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.EmployerType.Get(EmployerTypeID_orig, WebUID).Data, 0)?.Field(Of String)(EmployerType.Fields.EMPLOYERTYPENAME), Nothing),
                                        False)
                    dbChangeLog.Compare("Other Employer Type", OtherEmployerTypeName, OtherEmployerTypeName_orig, Nothing, Nothing, False)

                End If

                'Save the record to the database
                Dim DBObj As New Connection
                Dim dbCommand As SqlCommand
                ' The timestamp is taken before the procedure runs and is passed to Finalise.
                Dim lSilotimestamp As Long = DateTime.Now.Ticks
                Try

                    If Not DBObj.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBObj.ConnectionError)

                    dbCommand = New SqlCommand
                    dbCommand.Connection = DBObj.Conn
                    dbCommand.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the data-layer settings for usp_SaveTaxEmployer, not
                    ' from the procResult.
                    dbCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxEmployer)
                    dbCommand.CommandText = procResult.ProcName
                    dbCommand.Parameters.AddRange(ParameterList.ToArray)
                    ' The procedure returns no rows; its only result is the output value of the
                    ' TaxEmployerID parameter.
                    dbCommand.ExecuteNonQuery()

                    ' A DBNull output is turned into an exception and finalised as a general
                    ' error. Example: an insert that sends TaxEmployerID Nothing and gets 42 back
                    ' sets ReturnValue to 42; an update gets its own ID back.
                    If dbCommand.Parameters("@TaxEmployerID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxEmployerID")
                    ' A boxed Integer unboxes directly to Integer? here.
                    procResult.ReturnValue = DirectCast(dbCommand.Parameters("@TaxEmployerID").Value, Integer?)

                    ' Records the web cache expiry for this procedure only when not running as
                    ' web.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxEmployer)

                    procResult.Finalise(UserName, lSilotimestamp, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procResult.Finalise(UserName, lSilotimestamp, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(UserName, lSilotimestamp, Nothing, ex, Nothing, False)
                Finally
                    ' Related caches are expired even when the save failed. This runs before the
                    ' change-log read below, so that read sees fresh data.
                    CacheExpiry.ExpireSaveRelatedCache()

                    'Save the Change Log
                    If HasChangeLog AndAlso procResult.Success AndAlso dbChangeLog.HasChanges Then
                        ' The saved row is read back by its returned ID to supply the tax-return
                        ' link and the employer name for the log. An update is logged with type 2
                        ' and an insert with type 1.
                        Dim record = RENNONOR.DataLayer.TaxEmployer.Get(procResult.ReturnValue, WebUID)
                        LinkTaxReturnID = GeneralHelpers.SafeRows(record.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)

                        ' The return's full name is looked up only when the saved row links to a
                        ' tax return.
                        If LinkTaxReturnID.HasValue Then
                            TaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(LinkTaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                        End If

                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, 2, 1), dbChangeLog.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(record.Data, 0)?.Field(Of String)(Fields.EMPLOYERNAME), LinkTaxReturnID, TaxReturnFullName, Enums.DBChangeLogKey.TaxEmployer, WebUID, Nothing, Nothing)
                    End If

                    ' Closes the connection after the change log is written, whether the save
                    ' worked or not.
                    If DBObj IsNot Nothing Then DBObj.CloseConn()
                    DBObj.Dispose()
                End Try

                ' Failures have already been recorded on procResult through Finalise, so this one
                ' return serves success and failure.
                Return procResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' The key is sent as input only because a delete returns nothing. ClientID is used solely
        ''' for the row-security check.
        ''' </summary>
        Public Function [Delete](ByVal TaxEmployerID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult

            Dim ParameterList As New List(Of SqlParameter)
            Dim UserName As String = Nothing
            ' Same default as in Save: a given WebUID replaces this with the user's own change-log
            ' flag.
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Copy in parameters
                ParameterList.Add(ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.Input, TaxEmployerID))
                ParameterList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                'Create process result
                Dim procResult = New ProcResult With {
                    .ProcName = "usp_DeleteTaxEmployer",
                    .RootName = "TaxEmployer",
                    .Parameters = ParameterList,
                    .ProcType = Enums.ProcType.DELETE
                }

                'Get current user data
                If RENNONOR.IsRowSecurity AndAlso IsNothing(WebUID) Then
                    ' With row security on and no WebUID, nothing is deleted and the result is
                    ' finalised with the last flag True.
                    procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procResult
                End If

                If Not IsNothing(WebUID) Then
                    Dim dbUserSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserSecurity.Success Then
                        procResult.Finalise(UserName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    UserName = dbUserSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's change-log flag replaces the global default for this delete.
                    HasChangeLog = dbUserSecurity.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    'Check user permissions
                    dbUserSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserSecurity.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    ' The same role and row checks as Save apply, so a user who cannot edit cannot
                    ' delete either.
                    If Not dbUserSecurity.Success Then
                        procResult.Finalise(UserName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    If GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                    'Check row security
                    dbUserSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not dbUserSecurity.Success Then
                        procResult.Finalise(UserName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    If GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                End If

                ' Shown only after all security checks have passed.
                RENNONOR.ShowDALHourGlass?.Invoke()

                'Now create the changelog object populated with the audit trail
                Dim dbChangeLog = New ChangeLogHelper(False, True, False)

                'Populate the new change log object if necessary     
                Dim dt As CacheItem = Nothing
                ' These are declared without initialisers and so start as Nothing. They are filled
                ' only when the row still exists.
                Dim TaxEmployerID_deleted As Integer?
                Dim TaxReturnID_deleted As Integer?
                Dim EmployerName_deleted As String
                Dim TSJTypeID_deleted As Integer?
                Dim EmployerAddressID_deleted As Integer?
                Dim EmploymentStartDate_deleted As Date?
                Dim EmploymentEndDate_deleted As Date?
                Dim DefaultCurrencyID_deleted As Integer?
                Dim EmployerTypeID_deleted As Integer?
                Dim OtherEmployerTypeName_deleted As String
                Dim TaxReturnID As Integer? = Nothing                       'These 2 values are just saved to visually locate the return when clicking to the link in the changelog
                Dim TaxReturnFullName As String = Nothing

                If HasChangeLog Then
                    ' The row has to be read before the delete, because it cannot be read
                    ' afterwards. A failed read stops the delete.
                    dt = RENNONOR.DataLayer.TaxEmployer.Get(TaxEmployerID, WebUID)
                    If Not dt.Success Then
                        procResult.Finalise(Nothing, Nothing, dt.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    ' SafeRows with the null-conditional access leaves TaxReturnID as Nothing when
                    ' the row is missing, rather than raising an error.
                    TaxReturnID = GeneralHelpers.SafeRows(dt.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)

                    If TaxReturnID.HasValue Then
                        TaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If

                    ' The change log is filled only when the row exists. Each field is logged with
                    ' Nothing as the new value and the stored value as the old one.
                    If GeneralHelpers.IsNotEmpty(dt.Data) Then
                        TaxEmployerID_deleted = dt.Data.Rows(0).Field(Of Integer?)(Fields.TAXEMPLOYERID)
                        TaxReturnID_deleted = dt.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        EmployerName_deleted = dt.Data.Rows(0).Field(Of String)(Fields.EMPLOYERNAME)
                        TSJTypeID_deleted = dt.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                        EmployerAddressID_deleted = dt.Data.Rows(0).Field(Of Integer?)(Fields.EMPLOYERADDRESSID)
                        EmploymentStartDate_deleted = dt.Data.Rows(0).Field(Of Date?)(Fields.EMPLOYMENTSTARTDATE)
                        EmploymentEndDate_deleted = dt.Data.Rows(0).Field(Of Date?)(Fields.EMPLOYMENTENDDATE)
                        DefaultCurrencyID_deleted = dt.Data.Rows(0).Field(Of Integer?)(Fields.DEFAULTCURRENCYID)
                        EmployerTypeID_deleted = dt.Data.Rows(0).Field(Of Integer?)(Fields.EMPLOYERTYPEID)
                        OtherEmployerTypeName_deleted = dt.Data.Rows(0).Field(Of String)(Fields.OTHEREMPLOYERTYPENAME)

                        'Populate the change log
                        dbChangeLog.Compare("TaxEmployerID", Nothing, TaxEmployerID_deleted, Nothing, Nothing, False)
                        dbChangeLog.Compare("TaxReturnID", Nothing, TaxReturnID_deleted, Nothing, Nothing, False)
                        dbChangeLog.Compare("Employer Name", Nothing, EmployerName_deleted, Nothing, Nothing, False)
                        ' Only the old display name is looked up, because the new side is always
                        ' empty on a delete.
                        dbChangeLog.Compare("Employer Of", Nothing, TSJTypeID_deleted, Nothing,
                                            If(TSJTypeID_deleted.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID_deleted, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                            False)
                        dbChangeLog.Compare("Employer Address", Nothing, EmployerAddressID_deleted, Nothing,
                                            If(EmployerAddressID_deleted.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(EmployerAddressID_deleted, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing),
                                            False)
                        dbChangeLog.Compare("Employment Start Date", Nothing, EmploymentStartDate_deleted, Nothing, Nothing, True)
                        dbChangeLog.Compare("Employment End Date", Nothing, EmploymentEndDate_deleted, Nothing, Nothing, True)
                        dbChangeLog.Compare("Default Currency", Nothing, DefaultCurrencyID_deleted, Nothing,
                                            If(DefaultCurrencyID_deleted.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(DefaultCurrencyID_deleted, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing),
                                            False)
                        dbChangeLog.Compare("Employer Type", Nothing, EmployerTypeID_deleted, Nothing,
                                            If(EmployerTypeID_deleted.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.EmployerType.Get(EmployerTypeID_deleted, WebUID).Data, 0)?.Field(Of String)(EmployerType.Fields.EMPLOYERTYPENAME), Nothing),
                                            False)
                        dbChangeLog.Compare("Other Employer Type", Nothing, OtherEmployerTypeName_deleted, Nothing, Nothing, False)

                    End If
                End If

                Dim DBObj As New Connection
                Dim dbCommand As SqlCommand
                Dim lSilotimestamp As Long = DateTime.Now.Ticks
                Try

                    ' A failed open is turned into an exception and handled by the general Catch.
                    If Not DBObj.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBObj.ConnectionError)

                    dbCommand = New SqlCommand
                    dbCommand.Connection = DBObj.Conn
                    dbCommand.CommandType = CommandType.StoredProcedure
                    dbCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxEmployer)
                    dbCommand.CommandText = procResult.ProcName
                    dbCommand.Parameters.AddRange(ParameterList.ToArray)
                    ' The delete runs before anything is logged, so the change log below is
                    ' written only after the database call returns without error.
                    dbCommand.ExecuteNonQuery()

                    ' Records the web cache expiry for the delete procedure only when not running
                    ' as web.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxEmployer)

                    'Save the Change Log
                    If HasChangeLog AndAlso GeneralHelpers.IsNotEmpty(dt.Data) Then
                        ' AndAlso short-circuits, so dt, which is Nothing when logging is off, is
                        ' never read. The log uses the ID and name taken from the read before the
                        ' delete, with the D change-log type.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, dbChangeLog.ChangeText, TaxEmployerID_deleted, dt.Data.Rows(0).Field(Of String)(Fields.EMPLOYERNAME), TaxReturnID, TaxReturnFullName, Enums.DBChangeLogKey.TaxEmployer, WebUID, Nothing, Nothing)
                    End If

                    ' Finalise runs after the change log, so an exception thrown by the log save
                    ' is handled by the Catch blocks below.
                    procResult.Finalise(UserName, lSilotimestamp, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procResult.Finalise(UserName, lSilotimestamp, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(UserName, lSilotimestamp, Nothing, ex, Nothing, False)
                Finally
                    ' Related caches are expired whether or not the delete succeeded, before the
                    ' connection is closed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If DBObj IsNot Nothing Then DBObj.CloseConn()
                    DBObj.Dispose()
                End Try

                ' Success or failure is carried on procResult, which has been finalised on every
                ' path through the inner Try.
                Return procResult

            Finally
                ' Hides the hourglass on every exit, including the early returns from the security
                ' checks.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
