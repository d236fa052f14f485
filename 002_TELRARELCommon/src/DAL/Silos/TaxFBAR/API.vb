' Wraps the TaxFBAR stored procedures. Get runs usp_GetTaxFBAR and keeps each successful result in
' an in-memory CacheItem list, reusing it until it expires. Save and Delete run usp_SaveTaxFBAR
' and usp_DeleteTaxFBAR directly. Each public method stamps RENNONOR.LastActivityDateTime and then
' passes the same security gate. That gate refuses calls without a WebUID under row security, and
' for Save and Delete it also requires role and row security rows. When change logging is on, Save
' and Delete read the stored row first, diff it field by field, and write the text through
' ChangeLog.Save.
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxFBAR.Fields
Imports TELRAREL.Common.DAL.Silos.TaxFBAR
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel

Namespace DAL.Silos.TaxFBAR
''' <summary>
''' Each instance holds its own credentials and its own cache list, so cached Get results are shared
''' only by callers that use the same instance. The list is a BlockingCollection, so concurrent Add
''' and TryTake calls can work on it together.
''' </summary>
Public Class API
    ''' <summary>
    ''' Set once in the constructor. Server, database, user name and password are read from here
    ''' every time a CRUD method opens its own Connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' The cache of fetched result sets. Get prunes it on every call and appends each freshly
    ''' fetched CacheItem after a successful Fill. No other method in this class adds or removes
    ''' entries.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxFBAR"

    ''' <summary>
    ''' This is the default property, so api(id) reads it. It is True only when exactly one cached
    ''' entry has that CacheItemID; no match and two or more matches both give False. Expired
    ''' entries still count until the next Get prunes them.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Only stores the credentials. No connection is opened until Get, Save or Delete runs.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "CRUD Methods"
    ''' <summary>
    ''' Gets all content data decided as per the input parameters
    ''' </summary>
    ''' <param name="TaxFBARID">The unique identifier of the assoc table</param>
    ''' <param name="WebUID">The identifier for the current logged on web user</param>
    ''' <returns>Either a CacheItem with success status as True and a Data value containing the resultset in a DataTable, OR a CacheItem with success status as False and an ErrorMessage value containing a friendly error message</returns>
    Public Function [Get](Optional TaxFBARID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        ' A request-shaped CacheItem built from the filter. On a cache hit it is replaced by the
        ' cached object and thrown away; on a miss it is filled from the database and becomes the
        ' cached entry.
        Dim item As New CacheItem(TaxFBARID)
        item.ProcName = "usp_GetTaxFBAR"
        item.RootName = "TaxFBAR"
        item.RootDisplayName = "TaxFBAR"

        Dim compositeUserName As String = Nothing

        ' Stamped before the security checks, so even a refused call counts as activity.
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            'SecurityEvaluation Begins
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' Refusal path for row security with no web user. This line and the matching lines
                ' in Save and Delete are the only Finalise calls in the file that pass True as the
                ' last argument.
                item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return item
            End If
            If WebUID.HasValue Then
                ' Looks up the web user only to get the composite user name that is passed to
                ' Finalise. If the lookup fails, the call ends with that lookup's extended error
                ' message.
                Dim userCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userCacheItem.Success Then
                    item.Finalise(compositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return item
                End If
                ' Assumes a successful user lookup returns at least one row. The outer Try here
                ' has only a Finally, so any exception from this read leaves Get after the
                ' hourglass is hidden.
                compositeUserName = userCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
            'SecurityEvaluation Ends

            For n = 1 To CacheItemList.Count
                ' Pruning pass. The For bound is read once at loop start, so each entry present at
                ' the start is taken exactly once. Only entries whose ExpiryDateTime is still in
                ' the future are added back.
                Dim taken As CacheItem = Nothing
                ' With the default FIFO backing of BlockingCollection, a re-added entry goes
                ' behind the entries not yet taken, so none is visited twice. For example, three
                ' entries with one expired leave two entries behind.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Scans the surviving entries with the latest expiry first. When several entries match
            ' the same TaxFBARID, the one that expires last is used. Matching is decided by
            ' GeneralHelpers.ExactMatch on the TaxFBARID filter.
            For Each itm In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' Capped entries (IsMaxRows) are matched by the same ExactMatch test as full
                ' entries. A capped result set can therefore be served from cache like any other,
                ' and the hook further down still fires for it.
                If itm.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(itm.TaxFBARID, TaxFBARID) Then
                        item = itm
                        Exit For
                    End If
                    Continue For
                End If

                If GeneralHelpers.ExactMatch(itm.TaxFBARID, TaxFBARID) Then
                    item = itm
                    Exit For
                End If
            Next

            ' On a hit, item points at a cached object whose MasterData was set before it was
            ' added. Only a miss leaves MasterData empty and takes this branch to the database.
            If item.MasterData Is Nothing Then
                'Nothing cached, we need to query the database
                'First up we need to initialise the CacheItem with the relevant request parameters so the cache can recognise the conditionally cached result set
                item.CacheItemID = DateTime.Now.Ticks
                ' The timeout, cache lifetime and row cap all come from settings keyed by the
                ' usp_GetTaxFBAR enum value, not from fixed numbers here.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxFBAR)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxFBAR)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxFBAR)

                'Now we execute the proc to get the result set
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim result As New DataTable

                ' Start ticks, taken before the connection opens and passed to every Finalise call
                ' in the Try below.
                Dim msStart As Long = DateTime.Now.Ticks

                ' Records the request's SqlParameter list on the item. The command further down is
                ' fed from SQLParameters again.
                item.Parameters = item.SQLParameters
                Try
                    ' The hourglass is shown only on a cache miss. It is hidden in the outer
                    ' Finally on every exit, including cache hits and early refusals.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' OpenConn signals failure by returning False and filling ConnectionError.
                    ' Throwing here sends that message to the generic Catch, so a connection
                    ' failure ends as a failed result instead of escaping the method.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    ' Stored procedure command named by item.ProcName, using the timeout from the
                    ' per-proc setting. The adapter runs this command during Fill.
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName
                    }
                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    ' BeginLoadData turns off notifications, index maintenance and constraints
                    ' while Fill loads the rows. EndLoadData turns them back on and checks
                    ' constraints once all rows are in.
                    result.BeginLoadData()
                    adapter.Fill(result)
                    result.EndLoadData()
                    Dim resultCount As Integer = result.Rows.Count
                    ' Row cap. With MaxRows 500 and 730 rows returned, IsMaxRows becomes True and
                    ' only the first 500 rows, in the proc's order, are kept. Exactly 500 rows is
                    ' not over the cap, and a MaxRows with no value means no cap at all.
                    If item.MaxRows.HasValue AndAlso resultCount > item.MaxRows Then
                        item.IsMaxRows = True
                        result = result.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
                    End If
                    item.MasterData = result

                    ' Reached only after Fill and the cap have succeeded, so a failed query is
                    ' never cached. The Finalise call on the next line runs on the object that is
                    ' already in the cache.
                    CacheItemList.Add(item)

                    item.Finalise(compositeUserName, msStart, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    ' A SqlException goes to Finalise's fifth argument and any other exception to
                    ' the fourth. The start ticks are passed in both cases.
                    item.Finalise(compositeUserName, msStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    item.Finalise(compositeUserName, msStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the query worked. The connection wrapper is closed
                    ' before it is disposed, and the adapter is disposed as well.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed fetch returns at once. It skips the max-rows hook and ApplyLinq, and
                ' leaves the cache unchanged.
                If Not item.Success Then
                    Return item
                End If
            End If

            ' Raised for cached and fresh capped results alike, so the hook fires on every call
            ' that returns a capped set, not only the first one.
            If item.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' ApplyLinq is called on the chosen object, which is the cached entry itself after a
            ' hit or after a successful fetch. It uses this call's WebUID, and the caller receives
            ' its return value.
            Return item.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit from Get, including the early security returns that never showed
            ' the hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Saves the content data
    ''' </summary>
    ''' <param name="TaxFBARID">The unique identifier of the assoc table</param>
    ''' <param name="WebUID">The identifier for the current logged on web user</param>
    ''' <returns>An instance of ProcResult with the Success property set to True if execution was successful, otherwise False with an ErrorMessage containing a friendly error message</returns>
    Public Function Save(TaxFBARID As Integer?, TaxReturnID As Integer?, TSJTypeID As Integer?, BankName As String, CountryID As Integer?, AccountRef As String, BranchAddressID As Integer?, AccountCurrencyID As Integer?, AccountOwnershipTypeID As Integer?, SignatureAuthorityFirstName As String, SignatureAuthorityName As String, SignatureAuthorityRelationshipText As String, SignatureAuthorityRefTypeID As Integer?, SignatureAuthorityRef As String, JointAccountHolderText As String, JointAccountHolderRelationshipText As String, FBARAccountTypeID As Integer?, OtherFBARAccountTypeName As String, PensionTypeID As Integer?, PensionContributionTypeID As Integer?, UKContractBasedGroupPensionYNAnswerID As Integer?, SIPTypeID As Integer?, SIPCriteriaYNAnswerID As Integer?, LifeInsuranceTypeID As Integer?, TaxPreferredSavingsAccountTypeID As Integer?, CanadianTFSATypeID As Integer?, CanadianRESPThresholdYNAnswerID As Integer?, UKCashISAYNAnswerID As Integer?, OtherAccountMedicalYNAnswerID As Integer?, OtherAccountCriteriaYNAnswerID As Integer?, AccountHoldsYearEndCashYNAnswerID As Integer?, AccountCashAmt As Decimal?, AccountIncludesSharesYNAnswerID As Integer?, HighestPeakBalance As Decimal?, YearEndBalance As Decimal?, OpenedThisYearYNAnswerID As Integer?, OpenDate As Date?, ClosedThisYearYNAnswerID As Integer?, CloseDate As Date?, EarntInterestIncomeYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
        ' The parameter list is built before the security checks. The same list goes on the
        ' ProcResult and, later, on the command.
        Dim pList As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim compositeUserName As String = Nothing
        ' A supplied TaxFBARID means an existing row is being updated; Nothing means a new one.
        ' This flag drives the old-row read, the ChangeLogHelper mode and the change type written
        ' at the end.
        Dim isSave As Boolean = TaxFBARID.HasValue
        ' The global change-logging default. When a WebUID is supplied, it is replaced by that
        ' user's HASCHANGELOG flag.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Declared InputOutput so the proc can write the id back; it is read after execution.
            ' ClientID is never sent to the proc and is used only by the row-security check.
            pList.Add(ParameterHelper.CreateParameter("TaxFBARID", SqlDbType.Int, ParameterDirection.InputOutput, TaxFBARID))
            pList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            pList.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            pList.Add(ParameterHelper.CreateParameter("BankName", SqlDbType.VarChar, ParameterDirection.Input, BankName))
            pList.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
            pList.Add(ParameterHelper.CreateParameter("AccountRef", SqlDbType.VarChar, ParameterDirection.Input, AccountRef))
            pList.Add(ParameterHelper.CreateParameter("BranchAddressID", SqlDbType.Int, ParameterDirection.Input, BranchAddressID))
            pList.Add(ParameterHelper.CreateParameter("AccountCurrencyID", SqlDbType.Int, ParameterDirection.Input, AccountCurrencyID))
            pList.Add(ParameterHelper.CreateParameter("AccountOwnershipTypeID", SqlDbType.Int, ParameterDirection.Input, AccountOwnershipTypeID))
            pList.Add(ParameterHelper.CreateParameter("SignatureAuthorityFirstName", SqlDbType.VarChar, ParameterDirection.Input, SignatureAuthorityFirstName))
            pList.Add(ParameterHelper.CreateParameter("SignatureAuthorityName", SqlDbType.VarChar, ParameterDirection.Input, SignatureAuthorityName))
            pList.Add(ParameterHelper.CreateParameter("SignatureAuthorityRelationshipText", SqlDbType.VarChar, ParameterDirection.Input, SignatureAuthorityRelationshipText))
            pList.Add(ParameterHelper.CreateParameter("SignatureAuthorityRefTypeID", SqlDbType.Int, ParameterDirection.Input, SignatureAuthorityRefTypeID))
            pList.Add(ParameterHelper.CreateParameter("SignatureAuthorityRef", SqlDbType.VarChar, ParameterDirection.Input, SignatureAuthorityRef))
            pList.Add(ParameterHelper.CreateParameter("JointAccountHolderText", SqlDbType.VarChar, ParameterDirection.Input, JointAccountHolderText))
            pList.Add(ParameterHelper.CreateParameter("JointAccountHolderRelationshipText", SqlDbType.VarChar, ParameterDirection.Input, JointAccountHolderRelationshipText))
            pList.Add(ParameterHelper.CreateParameter("FBARAccountTypeID", SqlDbType.Int, ParameterDirection.Input, FBARAccountTypeID))
            pList.Add(ParameterHelper.CreateParameter("OtherFBARAccountTypeName", SqlDbType.VarChar, ParameterDirection.Input, OtherFBARAccountTypeName))
            pList.Add(ParameterHelper.CreateParameter("PensionTypeID", SqlDbType.Int, ParameterDirection.Input, PensionTypeID))
            pList.Add(ParameterHelper.CreateParameter("PensionContributionTypeID", SqlDbType.Int, ParameterDirection.Input, PensionContributionTypeID))
            pList.Add(ParameterHelper.CreateParameter("UKContractBasedGroupPensionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, UKContractBasedGroupPensionYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("SIPTypeID", SqlDbType.Int, ParameterDirection.Input, SIPTypeID))
            pList.Add(ParameterHelper.CreateParameter("SIPCriteriaYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SIPCriteriaYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("LifeInsuranceTypeID", SqlDbType.Int, ParameterDirection.Input, LifeInsuranceTypeID))
            pList.Add(ParameterHelper.CreateParameter("TaxPreferredSavingsAccountTypeID", SqlDbType.Int, ParameterDirection.Input, TaxPreferredSavingsAccountTypeID))
            pList.Add(ParameterHelper.CreateParameter("CanadianTFSATypeID", SqlDbType.Int, ParameterDirection.Input, CanadianTFSATypeID))
            pList.Add(ParameterHelper.CreateParameter("CanadianRESPThresholdYNAnswerID", SqlDbType.Int, ParameterDirection.Input, CanadianRESPThresholdYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("UKCashISAYNAnswerID", SqlDbType.Int, ParameterDirection.Input, UKCashISAYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("OtherAccountMedicalYNAnswerID", SqlDbType.Int, ParameterDirection.Input, OtherAccountMedicalYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("OtherAccountCriteriaYNAnswerID", SqlDbType.Int, ParameterDirection.Input, OtherAccountCriteriaYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("AccountHoldsYearEndCashYNAnswerID", SqlDbType.Int, ParameterDirection.Input, AccountHoldsYearEndCashYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("AccountCashAmt", SqlDbType.Decimal, ParameterDirection.Input, AccountCashAmt))
            pList.Add(ParameterHelper.CreateParameter("AccountIncludesSharesYNAnswerID", SqlDbType.Int, ParameterDirection.Input, AccountIncludesSharesYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("HighestPeakBalance", SqlDbType.Decimal, ParameterDirection.Input, HighestPeakBalance))
            pList.Add(ParameterHelper.CreateParameter("YearEndBalance", SqlDbType.Decimal, ParameterDirection.Input, YearEndBalance))
            pList.Add(ParameterHelper.CreateParameter("OpenedThisYearYNAnswerID", SqlDbType.Int, ParameterDirection.Input, OpenedThisYearYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("OpenDate", SqlDbType.Date, ParameterDirection.Input, OpenDate))
            pList.Add(ParameterHelper.CreateParameter("ClosedThisYearYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ClosedThisYearYNAnswerID))
            pList.Add(ParameterHelper.CreateParameter("CloseDate", SqlDbType.Date, ParameterDirection.Input, CloseDate))
            pList.Add(ParameterHelper.CreateParameter("EarntInterestIncomeYNAnswerID", SqlDbType.Int, ParameterDirection.Input, EarntInterestIncomeYNAnswerID))
            ' WebUID goes to the proc as the last parameter, as well as driving the security
            ' checks.
            pList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' Created before security so that a refused call still reports the proc name, root
            ' name and parameters.
            Dim result As ProcResult = New ProcResult With {
                .ProcName = "usp_SaveTaxFBAR",
                .RootName = "TaxFBAR",
                .Parameters = pList,
                .ProcType = Enums.ProcType.SAVE
            }

            'SecurityEvaluation Begins
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' The same refusal as in Get: row security is on and no web user was given.
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If
            If WebUID.HasValue Then
                ' Security chain: user lookup, then role check, then row check. Each unsuccessful
                ' lookup returns its extended error. A successful but empty role or row result
                ' returns a fixed permission message.
                Dim userCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userCacheItem.Success Then
                    result.Finalise(compositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' Assumes the successful user lookup has a row. The user name and change-log flag
                ' both come from row 0.
                compositeUserName = userCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' The per-user change-log flag overrides RENNONOR.HasChangeLog whenever a WebUID
                ' is supplied.
                hasChangeLog = userCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' Role check using the fixed value 561 and the user's role id from the lookup. Any
                ' returned row grants edit rights.
                userCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not userCacheItem.Success Then
                    result.Finalise(compositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                If GeneralHelpers.IsEmpty(userCacheItem.Data) Then
                    result.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
                ' Row check for this ClientID and WebUID. ClientID is optional and may be Nothing.
                userCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userCacheItem.Success Then
                    result.Finalise(compositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                If GeneralHelpers.IsEmpty(userCacheItem.Data) Then
                    result.Finalise(compositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
            End If
            'SecurityEvaluation Ends

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Built in update or insert mode from isSave. It collects each Compare call below and
            ' later supplies HasChanges and ChangeText. The hourglass shown just above is hidden
            ' by the outer Finally.
            Dim diffList = New ChangeLogHelper(isSave, False, False)
            Dim oldCacheItem As CacheItem = Nothing
            ' Every old value starts as Nothing. On an insert, or when no stored row is found,
            ' each supplied value is therefore compared against Nothing.
            Dim oldTaxFBARID As Integer? = Nothing
            Dim oldTaxReturnID1 As Integer? = Nothing
            Dim oldTSJTypeID As Integer? = Nothing
            Dim oldBankName As String = Nothing
            Dim oldCountryID As Integer? = Nothing
            Dim oldAccountRef As String = Nothing
            Dim oldBranchAddressID As Integer? = Nothing
            Dim oldAccountCurrencyID As Integer? = Nothing
            Dim oldAccountOwnershipTypeID As Integer? = Nothing
            Dim oldSignatureAuthorityFirstName As String = Nothing
            Dim oldSignatureAuthorityName As String = Nothing
            Dim oldSignatureAuthorityRelationshipText As String = Nothing
            Dim oldSignatureAuthorityRefTypeID As Integer? = Nothing
            Dim oldSignatureAuthorityRef As String = Nothing
            Dim oldJointAccountHolderText As String = Nothing
            Dim oldJointAccountHolderRelationshipText As String = Nothing
            Dim oldFBARAccountTypeID As Integer? = Nothing
            Dim oldOtherFBARAccountTypeName As String = Nothing
            Dim oldPensionTypeID As Integer? = Nothing
            Dim oldPensionContributionTypeID As Integer? = Nothing
            Dim oldUKContractBasedGroupPensionYNAnswerID As Integer? = Nothing
            Dim oldSIPTypeID As Integer? = Nothing
            Dim oldSIPCriteriaYNAnswerID As Integer? = Nothing
            Dim oldLifeInsuranceTypeID As Integer? = Nothing
            Dim oldTaxPreferredSavingsAccountTypeID As Integer? = Nothing
            Dim oldCanadianTFSATypeID As Integer? = Nothing
            Dim oldCanadianRESPThresholdYNAnswerID As Integer? = Nothing
            Dim oldUKCashISAYNAnswerID As Integer? = Nothing
            Dim oldOtherAccountMedicalYNAnswerID As Integer? = Nothing
            Dim oldOtherAccountCriteriaYNAnswerID As Integer? = Nothing
            Dim oldAccountHoldsYearEndCashYNAnswerID As Integer? = Nothing
            Dim oldAccountCashAmt As Decimal? = Nothing
            Dim oldAccountIncludesSharesYNAnswerID As Integer? = Nothing
            Dim oldHighestPeakBalance As Decimal? = Nothing
            Dim oldYearEndBalance As Decimal? = Nothing
            Dim oldOpenedThisYearYNAnswerID As Integer? = Nothing
            Dim oldOpenDate As Date? = Nothing
            Dim oldClosedThisYearYNAnswerID As Integer? = Nothing
            Dim oldCloseDate As Date? = Nothing
            Dim oldEarntInterestIncomeYNAnswerID As Integer? = Nothing

            ' All reads and lookups here happen before the save proc runs, so the diff describes
            ' the row as it was stored beforehand. An unsuccessful Get becomes a failed result.
            ' Any exception thrown here leaves Save after the outer Finally.
            If hasChangeLog Then 'Do not wrap in a try..catch...
                If isSave Then
                    ' Reads the current row with the same WebUID as this call, and only for
                    ' updates.
                    oldCacheItem = RENNONOR.DataLayer.TaxFBAR.Get(TaxFBARID, WebUID)
                    If Not oldCacheItem.Success Then
                        result.Finalise(Nothing, Nothing, oldCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    ' Only row 0 is read. An empty result leaves every old value at Nothing, so
                    ' the diff then looks like an insert.
                    If GeneralHelpers.IsNotEmpty(oldCacheItem.Data) Then
                        oldTaxFBARID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXFBARID)
                        ' oldTaxReturnID1 holds the stored tax return id for the TaxReturnID
                        ' comparison.
                        oldTaxReturnID1 = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        oldTSJTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                        oldBankName = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.BANKNAME)
                        oldCountryID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                        oldAccountRef = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.ACCOUNTREF)
                        oldBranchAddressID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.BRANCHADDRESSID)
                        oldAccountCurrencyID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ACCOUNTCURRENCYID)
                        oldAccountOwnershipTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ACCOUNTOWNERSHIPTYPEID)
                        oldSignatureAuthorityFirstName = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.SIGNATUREAUTHORITYFIRSTNAME)
                        oldSignatureAuthorityName = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.SIGNATUREAUTHORITYNAME)
                        oldSignatureAuthorityRelationshipText = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.SIGNATUREAUTHORITYRELATIONSHIPTEXT)
                        oldSignatureAuthorityRefTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.SIGNATUREAUTHORITYREFTYPEID)
                        oldSignatureAuthorityRef = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.SIGNATUREAUTHORITYREF)
                        oldJointAccountHolderText = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.JOINTACCOUNTHOLDERTEXT)
                        oldJointAccountHolderRelationshipText = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.JOINTACCOUNTHOLDERRELATIONSHIPTEXT)
                        oldFBARAccountTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.FBARACCOUNTTYPEID)
                        oldOtherFBARAccountTypeName = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.OTHERFBARACCOUNTTYPENAME)
                        oldPensionTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.PENSIONTYPEID)
                        oldPensionContributionTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.PENSIONCONTRIBUTIONTYPEID)
                        oldUKContractBasedGroupPensionYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.UKCONTRACTBASEDGROUPPENSIONYNANSWERID)
                        oldSIPTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.SIPTYPEID)
                        oldSIPCriteriaYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.SIPCRITERIAYNANSWERID)
                        oldLifeInsuranceTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.LIFEINSURANCETYPEID)
                        oldTaxPreferredSavingsAccountTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXPREFERREDSAVINGSACCOUNTTYPEID)
                        oldCanadianTFSATypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CANADIANTFSATYPEID)
                        oldCanadianRESPThresholdYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CANADIANRESPTHRESHOLDYNANSWERID)
                        oldUKCashISAYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.UKCASHISAYNANSWERID)
                        oldOtherAccountMedicalYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.OTHERACCOUNTMEDICALYNANSWERID)
                        oldOtherAccountCriteriaYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.OTHERACCOUNTCRITERIAYNANSWERID)
                        oldAccountHoldsYearEndCashYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ACCOUNTHOLDSYEARENDCASHYNANSWERID)
                        oldAccountCashAmt = oldCacheItem.Data.Rows(0).Field(Of Decimal?)(Fields.ACCOUNTCASHAMT)
                        oldAccountIncludesSharesYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ACCOUNTINCLUDESSHARESYNANSWERID)
                        oldHighestPeakBalance = oldCacheItem.Data.Rows(0).Field(Of Decimal?)(Fields.HIGHESTPEAKBALANCE)
                        oldYearEndBalance = oldCacheItem.Data.Rows(0).Field(Of Decimal?)(Fields.YEARENDBALANCE)
                        oldOpenedThisYearYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.OPENEDTHISYEARYNANSWERID)
                        oldOpenDate = oldCacheItem.Data.Rows(0).Field(Of Date?)(Fields.OPENDATE)
                        oldClosedThisYearYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CLOSEDTHISYEARYNANSWERID)
                        oldCloseDate = oldCacheItem.Data.Rows(0).Field(Of Date?)(Fields.CLOSEDATE)
                        oldEarntInterestIncomeYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.EARNTINTERESTINCOMEYNANSWERID)
                    End If
                End If

                ' Each Compare takes a label, the new and old raw values, the new and old display
                ' text, and a flag. NameOf produces the label "TaxFBARID". Plain ids, text and
                ' amounts pass Nothing as display text.
                diffList.Compare(Of Integer?)(NameOf(TaxFBARID), TaxFBARID, oldTaxFBARID, Nothing, Nothing, False)
                diffList.Compare(Of Integer?)(NameOf(TaxReturnID), TaxReturnID, oldTaxReturnID1, Nothing, Nothing, False)
                ' Lookup fields get their display text by fetching the lookup row and reading its
                ' name column. A Nothing id skips the fetch, and ?. gives Nothing when SafeRows
                ' finds no row. Each side that has a value costs one Get call, whether or not it
                ' changed.
                diffList.Compare(Of Integer?)("Filing Requirement For", TSJTypeID, oldTSJTypeID, If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(oldTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(oldTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                diffList.Compare(Of String)("Institution Name", BankName, oldBankName, Nothing, Nothing, False)
                ' Country text comes from COUNTRYNAME. The three False arguments are passed the
                ' same way for the new and old sides.
                diffList.Compare(Of Integer?)("Country", CountryID, oldCountryID, If(CountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), If(oldCountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(oldCountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                diffList.Compare(Of String)("Account Number", AccountRef, oldAccountRef, Nothing, Nothing, False)
                ' Branch Address is displayed by the lookup's FULLADDRESS column rather than a
                ' name.
                diffList.Compare(Of Integer?)("Branch Address", BranchAddressID, oldBranchAddressID, If(BranchAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(BranchAddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing), If(oldBranchAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(oldBranchAddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing), False)
                ' Account Currency is displayed by CURRENCYCODE rather than a name column.
                diffList.Compare(Of Integer?)("Account Currency", AccountCurrencyID, oldAccountCurrencyID, If(AccountCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(AccountCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), If(oldAccountCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(oldAccountCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                diffList.Compare(Of Integer?)("Account Ownership Type", AccountOwnershipTypeID, oldAccountOwnershipTypeID, If(AccountOwnershipTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.AccountOwnershipType.Get(AccountOwnershipTypeID, WebUID).Data, 0)?.Field(Of String)(AccountOwnershipType.Fields.ACCOUNTOWNERSHIPTYPENAME), Nothing), If(oldAccountOwnershipTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.AccountOwnershipType.Get(oldAccountOwnershipTypeID, WebUID).Data, 0)?.Field(Of String)(AccountOwnershipType.Fields.ACCOUNTOWNERSHIPTYPENAME), Nothing), False)
                diffList.Compare(Of String)("Signature Authority First Name", SignatureAuthorityFirstName, oldSignatureAuthorityFirstName, Nothing, Nothing, False)
                diffList.Compare(Of String)("Signature Authority Name on Account", SignatureAuthorityName, oldSignatureAuthorityName, Nothing, Nothing, False)
                diffList.Compare(Of String)("Signature Authority Relationship", SignatureAuthorityRelationshipText, oldSignatureAuthorityRelationshipText, Nothing, Nothing, False)
                diffList.Compare(Of Integer?)("Signature Authority Ref Type", SignatureAuthorityRefTypeID, oldSignatureAuthorityRefTypeID, If(SignatureAuthorityRefTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.SignatureAuthorityRefType.Get(SignatureAuthorityRefTypeID, WebUID).Data, 0)?.Field(Of String)(SignatureAuthorityRefType.Fields.SIGNATUREAUTHORITYREFTYPENAME), Nothing), If(oldSignatureAuthorityRefTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.SignatureAuthorityRefType.Get(oldSignatureAuthorityRefTypeID, WebUID).Data, 0)?.Field(Of String)(SignatureAuthorityRefType.Fields.SIGNATUREAUTHORITYREFTYPENAME), Nothing), False)
                diffList.Compare(Of String)("Signature Authority Account Owner SSN or EIN", SignatureAuthorityRef, oldSignatureAuthorityRef, Nothing, Nothing, False)
                diffList.Compare(Of String)("Joint Account Holder Names", JointAccountHolderText, oldJointAccountHolderText, Nothing, Nothing, False)
                diffList.Compare(Of String)("Joint Account Holder Relationship", JointAccountHolderRelationshipText, oldJointAccountHolderRelationshipText, Nothing, Nothing, False)
                ' The account type lookup passes Nothing as its second argument on both sides. The
                ' free-text "other" name is compared separately on the next line.
                diffList.Compare(Of Integer?)("Account Type", FBARAccountTypeID, oldFBARAccountTypeID, If(FBARAccountTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.FBARAccountType.Get(FBARAccountTypeID, Nothing, WebUID).Data, 0)?.Field(Of String)(FBARAccountType.Fields.FBARACCOUNTTYPENAME), Nothing), If(oldFBARAccountTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.FBARAccountType.Get(oldFBARAccountTypeID, Nothing, WebUID).Data, 0)?.Field(Of String)(FBARAccountType.Fields.FBARACCOUNTTYPENAME), Nothing), False)
                diffList.Compare(Of String)("Account Type Other Details", OtherFBARAccountTypeName, oldOtherFBARAccountTypeName, Nothing, Nothing, False)
                diffList.Compare(Of Integer?)("Employer Pension Type", PensionTypeID, oldPensionTypeID, If(PensionTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PensionType.Get(PensionTypeID, WebUID).Data, 0)?.Field(Of String)(PensionType.Fields.PENSIONTYPENAME), Nothing), If(oldPensionTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PensionType.Get(oldPensionTypeID, WebUID).Data, 0)?.Field(Of String)(PensionType.Fields.PENSIONTYPENAME), Nothing), False)
                diffList.Compare(Of Integer?)("Pension Contribution Type", PensionContributionTypeID, oldPensionContributionTypeID, If(PensionContributionTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PensionContributionType.Get(PensionContributionTypeID, WebUID).Data, 0)?.Field(Of String)(PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME), Nothing), If(oldPensionContributionTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PensionContributionType.Get(oldPensionContributionTypeID, WebUID).Data, 0)?.Field(Of String)(PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME), Nothing), False)
                ' Every yes/no question resolves through YNAnswer.Get, with the answer id in the
                ' second position and YNANSWERNAME as the text.
                diffList.Compare(Of Integer?)("UK Contract Based Group Pension?", UKContractBasedGroupPensionYNAnswerID, oldUKContractBasedGroupPensionYNAnswerID, If(UKContractBasedGroupPensionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, UKContractBasedGroupPensionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldUKContractBasedGroupPensionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldUKContractBasedGroupPensionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                diffList.Compare(Of Integer?)("Self Invested Pension Plan Type", SIPTypeID, oldSIPTypeID, If(SIPTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.SIPType.Get(SIPTypeID, WebUID).Data, 0)?.Field(Of String)(SIPType.Fields.SIPTYPENAME), Nothing), If(oldSIPTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.SIPType.Get(oldSIPTypeID, WebUID).Data, 0)?.Field(Of String)(SIPType.Fields.SIPTYPENAME), Nothing), False)
                diffList.Compare(Of Integer?)("SIPP Criteria Applicable?", SIPCriteriaYNAnswerID, oldSIPCriteriaYNAnswerID, If(SIPCriteriaYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SIPCriteriaYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldSIPCriteriaYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldSIPCriteriaYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                diffList.Compare(Of Integer?)("Life Insurance Type", LifeInsuranceTypeID, oldLifeInsuranceTypeID, If(LifeInsuranceTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.LifeInsuranceType.Get(LifeInsuranceTypeID, WebUID).Data, 0)?.Field(Of String)(LifeInsuranceType.Fields.LIFEINSURANCETYPENAME), Nothing), If(oldLifeInsuranceTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.LifeInsuranceType.Get(oldLifeInsuranceTypeID, WebUID).Data, 0)?.Field(Of String)(LifeInsuranceType.Fields.LIFEINSURANCETYPENAME), Nothing), False)
                diffList.Compare(Of Integer?)("Tax Preferred Savings Account Type", TaxPreferredSavingsAccountTypeID, oldTaxPreferredSavingsAccountTypeID, If(TaxPreferredSavingsAccountTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxPreferredSavingsAccountType.Get(TaxPreferredSavingsAccountTypeID, Nothing, WebUID).Data, 0)?.Field(Of String)(TaxPreferredSavingsAccountType.Fields.TAXPREFERREDSAVINGSACCOUNTTYPENAME), Nothing), If(oldTaxPreferredSavingsAccountTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxPreferredSavingsAccountType.Get(oldTaxPreferredSavingsAccountTypeID, Nothing, WebUID).Data, 0)?.Field(Of String)(TaxPreferredSavingsAccountType.Fields.TAXPREFERREDSAVINGSACCOUNTTYPENAME), Nothing), False)
                diffList.Compare(Of Integer?)("Canadian TFSA Type", CanadianTFSATypeID, oldCanadianTFSATypeID, If(CanadianTFSATypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.CanadianTFSAType.Get(CanadianTFSATypeID, WebUID).Data, 0)?.Field(Of String)(CanadianTFSAType.Fields.CANADIANTFSATYPENAME), Nothing), If(oldCanadianTFSATypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.CanadianTFSAType.Get(oldCanadianTFSATypeID, WebUID).Data, 0)?.Field(Of String)(CanadianTFSAType.Fields.CANADIANTFSATYPENAME), Nothing), False)
                diffList.Compare(Of Integer?)("Canadian RESP More Than 4 Beneficiaries?", CanadianRESPThresholdYNAnswerID, oldCanadianRESPThresholdYNAnswerID, If(CanadianRESPThresholdYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, CanadianRESPThresholdYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldCanadianRESPThresholdYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldCanadianRESPThresholdYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                diffList.Compare(Of Integer?)("UK ISA 100% cash?", UKCashISAYNAnswerID, oldUKCashISAYNAnswerID, If(UKCashISAYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, UKCashISAYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldUKCashISAYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldUKCashISAYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                diffList.Compare(Of Integer?)("Account for Medical or Education?", OtherAccountMedicalYNAnswerID, oldOtherAccountMedicalYNAnswerID, If(OtherAccountMedicalYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OtherAccountMedicalYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldOtherAccountMedicalYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldOtherAccountMedicalYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                diffList.Compare(Of Integer?)("Other Account Criteria Applicable?", OtherAccountCriteriaYNAnswerID, oldOtherAccountCriteriaYNAnswerID, If(OtherAccountCriteriaYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OtherAccountCriteriaYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldOtherAccountCriteriaYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldOtherAccountCriteriaYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                diffList.Compare(Of Integer?)("Account Holds Year-End Cash?", AccountHoldsYearEndCashYNAnswerID, oldAccountHoldsYearEndCashYNAnswerID, If(AccountHoldsYearEndCashYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, AccountHoldsYearEndCashYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldAccountHoldsYearEndCashYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldAccountHoldsYearEndCashYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                ' Amounts are compared as raw Decimal? values with no display text.
                diffList.Compare(Of Decimal?)("Account Cash Amt", AccountCashAmt, oldAccountCashAmt, Nothing, Nothing, False)
                diffList.Compare(Of Integer?)("Account Includes Shares?", AccountIncludesSharesYNAnswerID, oldAccountIncludesSharesYNAnswerID, If(AccountIncludesSharesYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, AccountIncludesSharesYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldAccountIncludesSharesYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldAccountIncludesSharesYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                diffList.Compare(Of Decimal?)("Highest Peak Balance", HighestPeakBalance, oldHighestPeakBalance, Nothing, Nothing, False)
                diffList.Compare(Of Decimal?)("Year End Balance", YearEndBalance, oldYearEndBalance, Nothing, Nothing, False)
                diffList.Compare(Of Integer?)("Opened This Year?", OpenedThisYearYNAnswerID, oldOpenedThisYearYNAnswerID, If(OpenedThisYearYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OpenedThisYearYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldOpenedThisYearYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldOpenedThisYearYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                ' The two date fields are the only Compare calls in Save that pass True as the
                ' final flag.
                diffList.Compare(Of Date?)("Opened Date", OpenDate, oldOpenDate, Nothing, Nothing, True)
                diffList.Compare(Of Integer?)("Closed This Year?", ClosedThisYearYNAnswerID, oldClosedThisYearYNAnswerID, If(ClosedThisYearYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, ClosedThisYearYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldClosedThisYearYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldClosedThisYearYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                diffList.Compare(Of Date?)("Closed Date", CloseDate, oldCloseDate, Nothing, Nothing, True)
                diffList.Compare(Of Integer?)("Earnt Interest Income?", EarntInterestIncomeYNAnswerID, oldEarntInterestIncomeYNAnswerID, If(EarntInterestIncomeYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, EarntInterestIncomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldEarntInterestIncomeYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldEarntInterestIncomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
            End If

            ' The save's connection is opened only after every change-log read has finished.
            Dim conn As New Connection
            Dim cmd As SqlCommand

            ' Start ticks for the Finalise calls below.
            Dim msStart As Long = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxFBAR),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(pList.ToArray)

                ' The affected-row count is ignored. Success is judged by the id the proc returns.
                cmd.ExecuteNonQuery()

                ' Relies on the parameter created from "TaxFBARID" being named "@TaxFBARID" in the
                ' collection. A DBNull id becomes an exception caught below, so the result is
                ' finalised as failed even though the proc itself raised no error.
                If cmd.Parameters("@TaxFBARID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxFBARID")
                End If
                ' ReturnValue holds the id the proc left in the output parameter. The change log
                ' below and the caller both use it.
                result.ReturnValue = DirectCast(cmd.Parameters("@TaxFBARID").Value, Integer?)

                ' Outside the web application, the save is recorded through DBWebCacheExpiry under
                ' usp_SaveTaxFBAR. Web calls skip this step.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxFBAR)
                End If

                result.Finalise(compositeUserName, msStart, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' A SqlException goes to Finalise's fifth argument and any other exception to the
                ' fourth, each with the start ticks.
                result.Finalise(compositeUserName, msStart, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(compositeUserName, msStart, Nothing, ex, Nothing, False)
            Finally
                ' Runs after both success and failure, and before any change-log entry is written.
                CacheExpiry.ExpireSaveRelatedCache()
                ' A change-log entry is written only when logging is on, the save succeeded, and
                ' at least one Compare found a difference.
                If hasChangeLog AndAlso result.Success AndAlso diffList.HasChanges Then
                    Dim newCacheItem As CacheItem
                    Dim newTaxReturnID As Integer?
                    Dim newTaxReturnName As String = Nothing
                    ' Re-reads the saved row by the returned id. This supplies FBARFULLNAME and
                    ' the tax return id, which Save does not take as inputs.
                    newCacheItem = RENNONOR.DataLayer.TaxFBAR.Get(result.ReturnValue, WebUID)
                    newTaxReturnID = GeneralHelpers.SafeRows(newCacheItem.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If newTaxReturnID.HasValue Then
                        ' The tax return name is looked up only when the saved row has a tax
                        ' return id.
                        newTaxReturnName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(newTaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    ' The change type is 2 when a TaxFBARID was supplied and 1 when it was not.
                    ' The entry is keyed to TaxFBAR with the returned id, the full name and the
                    ' tax return details.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isSave, 2, 1), diffList.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(newCacheItem.Data, 0)?.Field(Of String)(Fields.FBARFULLNAME), newTaxReturnID, newTaxReturnName, Enums.DBChangeLogKey.TaxFBAR, WebUID, Nothing, Nothing)
                End If
                ' The save connection is closed and disposed whatever the outcome.
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            ' Refusals and proc errors come back as a finalised result rather than an exception,
            ' so callers check Success and the error message.
            Return result
        Finally
            ' Runs on every exit from Save, including the security returns that happen before the
            ' hourglass is shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Deletes a record from the database based on the parameter(s)
    ''' </summary>
    ''' <param name="TaxFBARID">The unique identifier of the assoc table</param>
    ''' <param name="WebUID">The identifier for the current logged on web user</param>
    ''' <returns>An instance of ProcResult with the Success property set to True if execution was successful, otherwise False with an ErrorMessage containing a friendly error message</returns>
    Public Function Delete(TaxFBARID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
        ' As in Save, the result's logging flag starts from the global default and a WebUID
        ' replaces it.
        Dim pList As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim compositeUserName As String = Nothing
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Input only here: Delete needs an existing id and reads nothing back. ClientID again
            ' feeds only the row-security check.
            pList.Add(ParameterHelper.CreateParameter("TaxFBARID", SqlDbType.Int, ParameterDirection.Input, TaxFBARID))
            pList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' Created before security so that a refused delete still reports the proc details.
            Dim result As ProcResult = New ProcResult With {
                .ProcName = "usp_DeleteTaxFBAR",
                .RootName = "TaxFBAR",
                .Parameters = pList,
                .ProcType = Enums.ProcType.DELETE
            }

            'SecurityEvaluation Begins
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' The same refusal as in Get and Save when row security is on and no web user was
                ' given.
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If
            If WebUID.HasValue Then
                ' The same user, role and row chain as Save, with the same fixed 561 role value
                ' and the same permission messages.
                Dim userCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userCacheItem.Success Then
                    result.Finalise(compositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                compositeUserName = userCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' The per-user change-log flag replaces the global default for this delete.
                hasChangeLog = userCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                userCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not userCacheItem.Success Then
                    result.Finalise(compositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                If GeneralHelpers.IsEmpty(userCacheItem.Data) Then
                    result.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
                userCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userCacheItem.Success Then
                    result.Finalise(compositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                If GeneralHelpers.IsEmpty(userCacheItem.Data) Then
                    result.Finalise(compositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
            End If
            'SecurityEvaluation Ends

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Built in delete mode. Each Compare below passes Nothing as the new value, so every
            ' stored value is compared against Nothing.
            Dim diffList = New ChangeLogHelper(False, True, False)
            Dim oldCacheItem As CacheItem = Nothing
            ' oldTaxReturnID and oldTaxReturnName head the change-log entry. oldTaxReturnID1 feeds
            ' the field diff, although both come from the same column.
            Dim oldTaxReturnID As Integer? = Nothing
            Dim oldTaxReturnName As String = Nothing
            Dim oldTaxFBARID As Integer? = Nothing, oldTaxReturnID1 As Integer? = Nothing, oldTSJTypeID As Integer? = Nothing, oldBankName As String = Nothing, oldCountryID As Integer? = Nothing, oldAccountRef As String = Nothing, oldBranchAddressID As Integer? = Nothing, oldAccountCurrencyID As Integer? = Nothing, oldAccountOwnershipTypeID As Integer? = Nothing, oldSignatureAuthorityFirstName As String = Nothing, oldSignatureAuthorityName As String = Nothing, oldSignatureAuthorityRelationshipText As String = Nothing, oldSignatureAuthorityRefTypeID As Integer? = Nothing, oldSignatureAuthorityRef As String = Nothing, oldJointAccountHolderText As String = Nothing, oldJointAccountHolderRelationshipText As String = Nothing, oldFBARAccountTypeID As Integer? = Nothing, oldOtherFBARAccountTypeName As String = Nothing, oldPensionTypeID As Integer? = Nothing, oldPensionContributionTypeID As Integer? = Nothing, oldUKContractBasedGroupPensionYNAnswerID As Integer? = Nothing, oldSIPTypeID As Integer? = Nothing, oldSIPCriteriaYNAnswerID As Integer? = Nothing, oldLifeInsuranceTypeID As Integer? = Nothing, oldTaxPreferredSavingsAccountTypeID As Integer? = Nothing, oldCanadianTFSATypeID As Integer? = Nothing, oldCanadianRESPThresholdYNAnswerID As Integer? = Nothing, oldUKCashISAYNAnswerID As Integer? = Nothing, oldOtherAccountMedicalYNAnswerID As Integer? = Nothing, oldOtherAccountCriteriaYNAnswerID As Integer? = Nothing, oldAccountHoldsYearEndCashYNAnswerID As Integer? = Nothing, oldAccountCashAmt As Decimal? = Nothing, oldAccountIncludesSharesYNAnswerID As Integer? = Nothing, oldHighestPeakBalance As Decimal? = Nothing, oldYearEndBalance As Decimal? = Nothing, oldOpenedThisYearYNAnswerID As Integer? = Nothing, oldOpenDate As Date? = Nothing, oldClosedThisYearYNAnswerID As Integer? = Nothing, oldCloseDate As Date? = Nothing, oldEarntInterestIncomeYNAnswerID As Integer? = Nothing
            ' The old row must be read before the delete, because it no longer exists afterwards.
            If hasChangeLog Then
                ' An unsuccessful read ends the call as failed before anything is deleted.
                oldCacheItem = RENNONOR.DataLayer.TaxFBAR.Get(TaxFBARID, WebUID)
                If Not oldCacheItem.Success Then
                    result.Finalise(Nothing, Nothing, oldCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' SafeRows with ?. gives Nothing when no row came back, and the tax return name
                ' lookup is then skipped.
                oldTaxReturnID = GeneralHelpers.SafeRows(oldCacheItem.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                If oldTaxReturnID.HasValue Then
                    oldTaxReturnName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(oldTaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If
                ' With no stored row, the diff stays empty and the check after execution writes no
                ' change-log entry.
                If GeneralHelpers.IsNotEmpty(oldCacheItem.Data) Then
                    oldTaxFBARID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXFBARID)
                    oldTaxReturnID1 = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                    oldTSJTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                    oldBankName = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.BANKNAME)
                    oldCountryID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                    oldAccountRef = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.ACCOUNTREF)
                    oldBranchAddressID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.BRANCHADDRESSID)
                    oldAccountCurrencyID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ACCOUNTCURRENCYID)
                    oldAccountOwnershipTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ACCOUNTOWNERSHIPTYPEID)
                    oldSignatureAuthorityFirstName = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.SIGNATUREAUTHORITYFIRSTNAME)
                    oldSignatureAuthorityName = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.SIGNATUREAUTHORITYNAME)
                    oldSignatureAuthorityRelationshipText = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.SIGNATUREAUTHORITYRELATIONSHIPTEXT)
                    oldSignatureAuthorityRefTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.SIGNATUREAUTHORITYREFTYPEID)
                    oldSignatureAuthorityRef = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.SIGNATUREAUTHORITYREF)
                    oldJointAccountHolderText = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.JOINTACCOUNTHOLDERTEXT)
                    oldJointAccountHolderRelationshipText = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.JOINTACCOUNTHOLDERRELATIONSHIPTEXT)
                    oldFBARAccountTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.FBARACCOUNTTYPEID)
                    oldOtherFBARAccountTypeName = oldCacheItem.Data.Rows(0).Field(Of String)(Fields.OTHERFBARACCOUNTTYPENAME)
                    oldPensionTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.PENSIONTYPEID)
                    oldPensionContributionTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.PENSIONCONTRIBUTIONTYPEID)
                    oldUKContractBasedGroupPensionYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.UKCONTRACTBASEDGROUPPENSIONYNANSWERID)
                    oldSIPTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.SIPTYPEID)
                    oldSIPCriteriaYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.SIPCRITERIAYNANSWERID)
                    oldLifeInsuranceTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.LIFEINSURANCETYPEID)
                    oldTaxPreferredSavingsAccountTypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXPREFERREDSAVINGSACCOUNTTYPEID)
                    oldCanadianTFSATypeID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CANADIANTFSATYPEID)
                    oldCanadianRESPThresholdYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CANADIANRESPTHRESHOLDYNANSWERID)
                    oldUKCashISAYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.UKCASHISAYNANSWERID)
                    oldOtherAccountMedicalYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.OTHERACCOUNTMEDICALYNANSWERID)
                    oldOtherAccountCriteriaYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.OTHERACCOUNTCRITERIAYNANSWERID)
                    oldAccountHoldsYearEndCashYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ACCOUNTHOLDSYEARENDCASHYNANSWERID)
                    oldAccountCashAmt = oldCacheItem.Data.Rows(0).Field(Of Decimal?)(Fields.ACCOUNTCASHAMT)
                    oldAccountIncludesSharesYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ACCOUNTINCLUDESSHARESYNANSWERID)
                    oldHighestPeakBalance = oldCacheItem.Data.Rows(0).Field(Of Decimal?)(Fields.HIGHESTPEAKBALANCE)
                    oldYearEndBalance = oldCacheItem.Data.Rows(0).Field(Of Decimal?)(Fields.YEARENDBALANCE)
                    oldOpenedThisYearYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.OPENEDTHISYEARYNANSWERID)
                    oldOpenDate = oldCacheItem.Data.Rows(0).Field(Of Date?)(Fields.OPENDATE)
                    oldClosedThisYearYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CLOSEDTHISYEARYNANSWERID)
                    oldCloseDate = oldCacheItem.Data.Rows(0).Field(Of Date?)(Fields.CLOSEDATE)
                    oldEarntInterestIncomeYNAnswerID = oldCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.EARNTINTERESTINCOMEYNANSWERID)
                    ' Same labels and display lookups as Save, but only for the old side. The new
                    ' value and new display text are Nothing on every line.
                    diffList.Compare(Of Integer?)(NameOf(TaxFBARID), Nothing, oldTaxFBARID, Nothing, Nothing, False)
                    diffList.Compare(Of Integer?)("TaxReturnID", Nothing, oldTaxReturnID1, Nothing, Nothing, False)
                    ' Display text is fetched only for old ids that have a value, one lookup Get
                    ' per field.
                    diffList.Compare(Of Integer?)("Filing Requirement For", Nothing, oldTSJTypeID, Nothing, If(oldTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(oldTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                    diffList.Compare(Of String)("Institution Name", Nothing, oldBankName, Nothing, Nothing, False)
                    diffList.Compare(Of Integer?)("Country", Nothing, oldCountryID, Nothing, If(oldCountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(oldCountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                    diffList.Compare(Of String)("Account Number", Nothing, oldAccountRef, Nothing, Nothing, False)
                    diffList.Compare(Of Integer?)("Branch Address", Nothing, oldBranchAddressID, Nothing, If(oldBranchAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(oldBranchAddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing), False)
                    diffList.Compare(Of Integer?)("Account Currency", Nothing, oldAccountCurrencyID, Nothing, If(oldAccountCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(oldAccountCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                    diffList.Compare(Of Integer?)("Account Ownership Type", Nothing, oldAccountOwnershipTypeID, Nothing, If(oldAccountOwnershipTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.AccountOwnershipType.Get(oldAccountOwnershipTypeID, WebUID).Data, 0)?.Field(Of String)(AccountOwnershipType.Fields.ACCOUNTOWNERSHIPTYPENAME), Nothing), False)
                    diffList.Compare(Of String)("Signature Authority First Name", Nothing, oldSignatureAuthorityFirstName, Nothing, Nothing, False)
                    diffList.Compare(Of String)("Signature Authority Name on Account", Nothing, oldSignatureAuthorityName, Nothing, Nothing, False)
                    diffList.Compare(Of String)("Signature Authority Relationship", Nothing, oldSignatureAuthorityRelationshipText, Nothing, Nothing, False)
                    diffList.Compare(Of Integer?)("Signature Authority Ref Type", Nothing, oldSignatureAuthorityRefTypeID, Nothing, If(oldSignatureAuthorityRefTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.SignatureAuthorityRefType.Get(oldSignatureAuthorityRefTypeID, WebUID).Data, 0)?.Field(Of String)(SignatureAuthorityRefType.Fields.SIGNATUREAUTHORITYREFTYPENAME), Nothing), False)
                    diffList.Compare(Of String)("Signature Authority Account Owner SSN or EIN", Nothing, oldSignatureAuthorityRef, Nothing, Nothing, False)
                    diffList.Compare(Of String)("Joint Account Holder Names", Nothing, oldJointAccountHolderText, Nothing, Nothing, False)
                    diffList.Compare(Of String)("Joint Account Holder Relationship", Nothing, oldJointAccountHolderRelationshipText, Nothing, Nothing, False)
                    diffList.Compare(Of Integer?)("Account Type", Nothing, oldFBARAccountTypeID, Nothing, If(oldFBARAccountTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.FBARAccountType.Get(oldFBARAccountTypeID, Nothing, WebUID).Data, 0)?.Field(Of String)(FBARAccountType.Fields.FBARACCOUNTTYPENAME), Nothing), False)
                    diffList.Compare(Of String)("Account Type Other Details", Nothing, oldOtherFBARAccountTypeName, Nothing, Nothing, False)
                    diffList.Compare(Of Integer?)("Employer Pension Type", Nothing, oldPensionTypeID, Nothing, If(oldPensionTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PensionType.Get(oldPensionTypeID, WebUID).Data, 0)?.Field(Of String)(PensionType.Fields.PENSIONTYPENAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Pension Contribution Type", Nothing, oldPensionContributionTypeID, Nothing, If(oldPensionContributionTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PensionContributionType.Get(oldPensionContributionTypeID, WebUID).Data, 0)?.Field(Of String)(PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME), Nothing), False)
                    diffList.Compare(Of Integer?)("UK Contract Based Group Pension?", Nothing, oldUKContractBasedGroupPensionYNAnswerID, Nothing, If(oldUKContractBasedGroupPensionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldUKContractBasedGroupPensionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Self Invested Pension Plan Type", Nothing, oldSIPTypeID, Nothing, If(oldSIPTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.SIPType.Get(oldSIPTypeID, WebUID).Data, 0)?.Field(Of String)(SIPType.Fields.SIPTYPENAME), Nothing), False)
                    diffList.Compare(Of Integer?)("SIPP Criteria Applicable?", Nothing, oldSIPCriteriaYNAnswerID, Nothing, If(oldSIPCriteriaYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldSIPCriteriaYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Life Insurance Type", Nothing, oldLifeInsuranceTypeID, Nothing, If(oldLifeInsuranceTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.LifeInsuranceType.Get(oldLifeInsuranceTypeID, WebUID).Data, 0)?.Field(Of String)(LifeInsuranceType.Fields.LIFEINSURANCETYPENAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Tax Preferred Savings Account Type", Nothing, oldTaxPreferredSavingsAccountTypeID, Nothing, If(oldTaxPreferredSavingsAccountTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxPreferredSavingsAccountType.Get(oldTaxPreferredSavingsAccountTypeID, Nothing, WebUID).Data, 0)?.Field(Of String)(TaxPreferredSavingsAccountType.Fields.TAXPREFERREDSAVINGSACCOUNTTYPENAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Canadian TFSA Type", Nothing, oldCanadianTFSATypeID, Nothing, If(oldCanadianTFSATypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.CanadianTFSAType.Get(oldCanadianTFSATypeID, WebUID).Data, 0)?.Field(Of String)(CanadianTFSAType.Fields.CANADIANTFSATYPENAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Canadian RESP More Than 4 Beneficiaries?", Nothing, oldCanadianRESPThresholdYNAnswerID, Nothing, If(oldCanadianRESPThresholdYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldCanadianRESPThresholdYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Integer?)("UK ISA 100% cash?", Nothing, oldUKCashISAYNAnswerID, Nothing, If(oldUKCashISAYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldUKCashISAYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Account for Medical or Education?", Nothing, oldOtherAccountMedicalYNAnswerID, Nothing, If(oldOtherAccountMedicalYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldOtherAccountMedicalYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Other Account Criteria Applicable?", Nothing, oldOtherAccountCriteriaYNAnswerID, Nothing, If(oldOtherAccountCriteriaYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldOtherAccountCriteriaYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Integer?)("Account Holds Year-End Cash?", Nothing, oldAccountHoldsYearEndCashYNAnswerID, Nothing, If(oldAccountHoldsYearEndCashYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldAccountHoldsYearEndCashYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Decimal?)("Account Cash Amt", Nothing, oldAccountCashAmt, Nothing, Nothing, False)
                    diffList.Compare(Of Integer?)("Account Includes Shares?", Nothing, oldAccountIncludesSharesYNAnswerID, Nothing, If(oldAccountIncludesSharesYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldAccountIncludesSharesYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Decimal?)("Highest Peak Balance", Nothing, oldHighestPeakBalance, Nothing, Nothing, False)
                    diffList.Compare(Of Decimal?)("Year End Balance", Nothing, oldYearEndBalance, Nothing, Nothing, False)
                    diffList.Compare(Of Integer?)("Opened This Year?", Nothing, oldOpenedThisYearYNAnswerID, Nothing, If(oldOpenedThisYearYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldOpenedThisYearYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    ' The two dates again pass True as the final flag.
                    diffList.Compare(Of Date?)("Opened Date", Nothing, oldOpenDate, Nothing, Nothing, True)
                    diffList.Compare(Of Integer?)("Closed This Year?", Nothing, oldClosedThisYearYNAnswerID, Nothing, If(oldClosedThisYearYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldClosedThisYearYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    diffList.Compare(Of Date?)("Closed Date", Nothing, oldCloseDate, Nothing, Nothing, True)
                    diffList.Compare(Of Integer?)("Earnt Interest Income?", Nothing, oldEarntInterestIncomeYNAnswerID, Nothing, If(oldEarntInterestIncomeYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldEarntInterestIncomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                End If
            End If

            ' The connection is opened only after the old row and its display text have been
            ' gathered.
            Dim conn As New Connection
            Dim cmd As SqlCommand

            ' Start ticks for the Finalise calls below.
            Dim msStart As Long = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxFBAR),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(pList.ToArray)

                ' The affected-row count is ignored. Delete has no output to check, so any run
                ' without an error counts as success.
                cmd.ExecuteNonQuery()

                ' Outside the web application, the delete is recorded through DBWebCacheExpiry
                ' under usp_DeleteTaxFBAR.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxFBAR)
                End If

                ' hasChangeLog is tested first, so oldCacheItem is never touched when logging is
                ' off. In that case it is still Nothing.
                If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(oldCacheItem.Data) Then
                    ' Written inside the Try after the proc has run, unlike Save, which writes its
                    ' entry in the Finally. An exception from ChangeLog.Save is therefore caught,
                    ' and the result is finalised as failed even though the delete has already
                    ' executed. The entry uses type D, the old id, the full name and the tax
                    ' return read beforehand.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, diffList.ChangeText, oldTaxFBARID, oldCacheItem.Data.Rows(0).Field(Of String)(Fields.FBARFULLNAME), oldTaxReturnID, oldTaxReturnName, Enums.DBChangeLogKey.TaxFBAR, WebUID, Nothing, Nothing)
                End If

                result.Finalise(compositeUserName, msStart, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' A SqlException goes to the fifth argument and any other exception to the fourth.
                result.Finalise(compositeUserName, msStart, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(compositeUserName, msStart, Nothing, ex, Nothing, False)
            Finally
                ' Runs after both success and failure, before the connection is closed.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            ' Refusals and proc errors come back as a finalised result rather than an exception.
            Return result
        Finally
            ' Runs on every exit from Delete, including returns that never showed the hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region
End Class
End Namespace
