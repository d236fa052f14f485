#Region " Imports "

Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.Common
Imports System.Linq
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json

#End Region

Namespace DAL.Silos.TaxPFIC
    ''' <summary>
    ''' Data access for TaxPFIC records. Each instance keeps its own list of cached read results.
    ''' BlockingCollection lets several threads add and take items without extra locking.
    ''' </summary>
    Public Class API

#Region " Construction "

        ''' <summary>
        ''' These credentials are used for every connection this instance opens.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            ' The constructor only stores the credentials. Get, Save and Delete each read Server,
            ' Database, UserName and Password from this field when they open a connection, so
            ' every query and write made through one instance goes to the same database under the
            ' same login.
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Constants "

#End Region

#Region " Variables "

        ''' <summary>
        ''' ReadOnly means only the constructor can assign this field, so the target database cannot
        ''' change for the life of the instance, and reaching a different database needs a different
        ''' API instance.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' This holds the results of Get. Items are added only after a successful query.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' This holds the same text as the RootName and RootDisplayName that Get puts on each item
        ''' it builds. It is Friend and writable, so it can be read or replaced from elsewhere in
        ''' the assembly.
        ''' </summary>
        Friend Property CacheName As String = "TaxPFIC"

#End Region

#Region " Functions "

        ''' <summary>
        ''' This is True only when exactly one cached item has this ID; zero or several matches both
        ''' give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' The match is on CacheItemID, the tick-based ID that Get stamps on each freshly
                ' queried item, not on TaxPFICID, so a caller needs an ID taken from a returned
                ' item. The query walks the whole collection on every call, and once a later purge
                ' in Get removes an expired item, this becomes False for its ID.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached result for the same TaxPFICID when one exists. Otherwise it runs
        ''' usp_GetTaxPFIC and caches the rows. Failures come back in the item, not as exceptions.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxPFICID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

            ' This starts as a fresh item and is replaced if the cache already holds one for this
            ' ID. MasterData being Nothing later is what tells a cache miss from a hit.
            Dim cci As New CacheItem(TaxPFICID)
            ' ProcName also becomes the command text if the query runs. It is set together with
            ' RootName and RootDisplayName before any check, so even an item returned by a refusal
            ' or a failed user lookup carries these names for Finalise to report.
            cci.ProcName = "usp_GetTaxPFIC"
            cci.RootName = "TaxPFIC"
            cci.RootDisplayName = "TaxPFIC"
            ' compositeUsername stays Nothing unless a WebUID is given and the user lookup
            ' succeeds. It is then passed to every later Finalise, so both failures and successes
            ' are tied to that user.
            Dim compositeUsername As String = Nothing

            ' This is updated on every call, including ones that are refused.
            RENNONOR.LastActivityDateTime = Date.Now

            ' The outer Try has no Catch, only a Finally. Failures inside the query block are
            ' turned into Finalise calls, but an exception raised outside it, for example by the
            ' user lookup, by reading its first row, or by ApplyLinq, reaches the caller after the
            ' hourglass has been hidden.
            Try

                ' With row security on, a call without WebUID ends here without touching the cache
                ' or the database. The last Finalise argument is True only on this path.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    cci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cci
                End If

                ' When WebUID is Nothing and row security is off, the user lookup is skipped and
                ' the read runs with no user name attached. With a WebUID, the lookup runs before
                ' the cache purge and search, so a failed lookup returns without touching
                ' CacheItemList.
                If WebUID IsNot Nothing Then
                    Dim userCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not userCacheItem.Success Then
                        ' The lookup's own ExtendedErrorMessage is passed as the error text, and
                        ' the start-ticks argument is Nothing because no query has been timed yet.
                        ' compositeUsername is still Nothing at this point.
                        cci.Finalise(compositeUsername, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cci
                    End If
                    ' Row 0 is read without a row count check, so the user lookup must return a
                    ' row whenever Success is True.
                    compositeUsername = userCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'Ensure we aren't putting too many cache items in memory
                For n = 1 To CacheItemList.Count
                    ' Each entry is taken once and put back only while unexpired. This purge runs
                    ' before the lookup below.
                    Dim taken As CacheItem = Nothing
                    ' Taking and re-adding cycles the items through the collection, which
                    ' BlockingCollection backs by a first-in, first-out queue by default. For
                    ' example, with A (expired), B and C queued, three passes run: A is taken and
                    ' dropped, and B and C are taken and put back, leaving B then C. The loop
                    ' bound is read once at the start, so an empty collection skips the loop. If
                    ' another thread has already emptied the collection, TryTake returns False and
                    ' that pass does nothing.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Always prefer one that is not expired
                For Each item As CacheItem In (From ci In CacheItemList _
                                                  Order By ci.ExpiryDateTime Descending)
                    ' Items are visited latest expiry first, so among several matches for the ID
                    ' the one with the most time left is used.
                    If item.IsMaxRows Then
                        ' Both branches apply the same ExactMatch test to the item's TaxPFICID and
                        ' the requested one, so an item cut at MaxRows is reused on the same terms
                        ' as a complete one. IsMaxRows matters only later, when the handler is
                        ' called.
                        If GeneralHelpers.ExactMatch(item.TaxPFICID, TaxPFICID) Then
                            ' The freshly built item is set aside and the cached one is used from
                            ' here on. Items this method adds always have MasterData set, so after
                            ' this assignment the query block below is skipped.
                            cci = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxPFICID, TaxPFICID) Then
                            cci = item
                            Exit For
                        End If
                    End If
                Next

                ' No cached item matched, so the query runs.
                If cci.MasterData Is Nothing Then
                    ' Ticks give the ID. One tick is 100 ns, so a single millisecond spans 10,000
                    ' possible IDs. Two items made in the same tick share an ID, and CacheExists
                    ' then returns False for it.
                    cci.CacheItemID = Date.Now.Ticks
                    ' The timeout, cache lifetime and row cap all come from the same key, 19046.
                    cci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxPFIC)
                    ' These three settings are read from RENNONOR.DataLayer on each cache miss and
                    ' stored on the item, so a changed setting applies to the next query but not
                    ' to items already in the cache.
                    cci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxPFIC)
                    cci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxPFIC)

                    ' OpenConn reports failure by returning False and leaving the reason in
                    ' ConnectionError rather than by throwing, which is why its result is tested
                    ' explicitly below.
                    Dim sqlCon As New Connection
                    Dim sqlCom As SqlCommand
                    ' The adapter and table are created before the inner Try so that the Finally
                    ' can dispose the adapter even when opening the connection fails and nothing
                    ' else has run.
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    ' These ticks are taken before the connection is opened. They are handed to
                    ' every Finalise call from here on, on both the success and the failure paths.
                    Dim startDT As Long = Date.Now.Ticks

                    ' The parameters are kept on the item so that Finalise can report them.
                    cci.Parameters = cci.SQLParameters

                    ' Only this inner block catches exceptions. Anything that fails in it, from
                    ' opening the connection to adding the item to the cache, is passed to
                    ' Finalise instead of escaping, and the Success check after the block decides
                    ' whether Get carries on.
                    Try

                        ' The ?. operator skips the call when no handler is assigned. The
                        ' hourglass is shown only on a cache miss, just before the database work
                        ' starts, while the matching hide runs in the outer Finally.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying ConnectionError, so it is
                        ' reported like any other failure.
                        If Not sqlCon.OpenConn(_appDbCredentials.Server,
                                               _appDbCredentials.Database,
                                               _appDbCredentials.UserName,
                                               _appDbCredentials.Password) Then
                            Throw New Exception(sqlCon.ConnectionError)
                        End If

                        ' SqlCommand.CommandTimeout is counted in seconds, so QueryTimeout is used
                        ' as a number of seconds here, and a value of 0 lets the command wait
                        ' without limit. CommandText is the procedure name set at the top of the
                        ' method.
                        sqlCom = New SqlCommand With {
                            .Connection = sqlCon.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cci.QueryTimeout,
                            .CommandText = cci.ProcName
                        }
                        sqlCom.Parameters.AddRange(cci.SQLParameters.ToArray)

                        ' Fill finds the connection already open and leaves it in the state it
                        ' found it, so closing the connection stays the job of the Finally below.
                        da.SelectCommand = sqlCom

                        ' BeginLoadData turns off notifications, index upkeep and constraint
                        ' checks while Fill loads the rows. EndLoadData turns them back on and can
                        ' throw if the loaded rows break a constraint.
                        dt.BeginLoadData()
                        ' Fill adds the columns and rows of the first result set to the table. If
                        ' the procedure returned more than one result set, the others would not
                        ' appear in this table.
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Rows beyond MaxRows are dropped and the item is flagged. For example,
                        ' with MaxRows 500 and 730 rows returned, the first 500 are kept. If
                        ' MaxRows is Nothing, the comparison yields Nothing, which If treats as
                        ' False, so nothing is cut.
                        If dt.Rows.Count > cci.MaxRows Then
                            cci.IsMaxRows = True
                            ' CopyToDataTable builds a new table with the same columns from the
                            ' kept rows, and that copy replaces dt, so the cached item never holds
                            ' the rows beyond the cap.
                            dt = dt.AsEnumerable.Take(cci.MaxRows.Value).CopyToDataTable
                        End If

                        ' Later Get calls depend on this assignment: a cached item whose
                        ' MasterData is set is reused instead of being queried again.
                        cci.MasterData = dt

                        ' Only a successful fill reaches this line, so a failed query is never
                        ' cached. The item is added before Finalise runs on it.
                        CacheItemList.Add(cci)

                        cci.Finalise(compositeUsername, startDT, Nothing, Nothing, Nothing, False)

                    Catch e As SqlException
                        ' SqlException is caught before Exception because it derives from it, and
                        ' swapping the two Catch blocks would send database errors to the general
                        ' handler. The SQL error goes in Finalise's fifth slot and any other
                        ' exception in its fourth.
                        cci.Finalise(compositeUsername, startDT, Nothing, Nothing, e, False)
                    Catch ex As Exception
                        cci.Finalise(compositeUsername, startDT, Nothing, ex, Nothing, False)

                    Finally
                        ' This runs after failures too, so the connection and adapter never
                        ' outlive the call.
                        If sqlCon IsNot Nothing Then sqlCon.CloseConn()
                        sqlCon.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed query returns now, skipping the max-rows handler and ApplyLinq.
                    If Not cci.Success Then Return cci

                End If


                ' This runs for cache hits as well, so the handler fires every time a truncated
                ' item is returned, not only when the rows were first cut.
                If cci.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cci)
                End If

                ' The caller gets ApplyLinq's result for this WebUID, on cache hits and fresh
                ' reads alike.
                Return cci.ApplyLinq(WebUID)

            Finally
                ' The hourglass is hidden on every exit, including the early returns made before
                ' it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Inserts or updates one TaxPFIC row through usp_SaveTaxPFIC. On success the saved ID is
        ''' in ReturnValue. Errors are reported in the result, not thrown.
        ''' </summary>
        Public Function Save(ByVal TaxPFICID As Integer?, ByVal TaxReturnID As Integer?, ByVal PFICName As String, ByVal TSJTypeID As Integer?, ByVal Form8621FiledYNAnswerID As Integer?, ByVal AccountRef As String, ByVal AddressID As Integer?, ByVal CountryID As Integer?, ByVal CurrencyID As Integer?, ByVal StartDate As Date?, ByVal EndDate As Date?, ByVal PFICDesc As String, ByVal FirstYearAcquiredYNAnswerID As Integer?, ByVal FirstYearTradedYNAnswerID As Integer?, ByVal FirstYearFilingYNAnswerID As Integer?, ByVal QEFYNAnswerID As Integer?, ByVal QEFForeignPartnershipYNAnswerID As Integer?, ByVal MarkToMarketYNAnswerID As Integer?, ByVal StartOfYearNoOfUnits As Decimal?, ByVal AcquiredDate As Date?, ByVal StartOfYearValue As Decimal?, ByVal SoldYNAnswerID As Integer?, ByVal SaleInCapitalGainYNAnswerID As Integer?, ByVal AdditionalYNAnswerID As Integer?, ByVal AdditionalNoOfUnits As Decimal?, ByVal AdditionDate As Date?, ByVal AdditionalValue As Decimal?, ByVal EndOfYearValue As Decimal?, ByVal UnreversedIinclusionYNAnswerID As Integer?, ByVal DistributionAmt As Decimal?, ByVal DistributionDate As Date?, ByVal PastDistributionYear1Amt As Decimal?, ByVal PastDistributionYear2Amt As Decimal?, ByVal PastDistributionYear3Amt As Decimal?, ByVal WebUID As Integer?, Optional ByVal ClientID As Integer? = Nothing) As ProcResult

            ' The parameters are gathered in a list first so that the same list can be stored on
            ' prResult for reporting and then added to the command. What is reported is therefore
            ' exactly what is sent.
            Dim lpSQLParameters As New List(Of SqlParameter)
            ' compositeUsername is filled from the user row only when WebUID is given and the
            ' lookup succeeds. Refusals before that point are reported without a user name.
            Dim compositeUsername As String = Nothing
            ' A TaxPFICID means update and Nothing means insert. The same value goes in as an
            ' InputOutput parameter, so the procedure can hand back the ID it used, which becomes
            ' ReturnValue.
            Dim isUpdated As Boolean = TaxPFICID IsNot Nothing
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            ' The activity time is stamped before any check, so a save that is refused or fails
            ' still counts as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            ' This outer Try has only a Finally. Failures during the SQL call are caught further
            ' in and reported through prResult. An exception from building the parameters, the
            ' security lookups, the pre-save read or the display-name lookups passes to the caller
            ' once the hourglass has been hidden.
            Try

                ' This parameter is InputOutput so the procedure can return the ID of the row it
                ' inserted.
                lpSQLParameters.Add(ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPFICID))
                ' Each remaining argument goes in as an Input parameter whose SQL type follows its
                ' .NET type: Integer? as Int, String as VarChar, Date? as Date and Decimal? as
                ' Decimal. Nothing values are handed to CreateParameter as they stand, so
                ' CreateParameter decides how a missing value reaches the procedure.
                lpSQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("PFICName", SqlDbType.VarChar, ParameterDirection.Input, PFICName))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                ' The YNAnswerID arguments are sent as plain Int IDs. Their readable answer names
                ' are looked up only for the change log, never for the procedure.
                lpSQLParameters.Add(ParameterHelper.CreateParameter("Form8621FiledYNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form8621FiledYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("AccountRef", SqlDbType.VarChar, ParameterDirection.Input, AccountRef))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                ' SqlDbType.Date holds only a calendar date, so any time of day on StartDate, or
                ' on the other Date? arguments, does not reach the database.
                lpSQLParameters.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("EndDate", SqlDbType.Date, ParameterDirection.Input, EndDate))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("PFICDesc", SqlDbType.VarChar, ParameterDirection.Input, PFICDesc))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("FirstYearAcquiredYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FirstYearAcquiredYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("FirstYearTradedYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FirstYearTradedYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("FirstYearFilingYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FirstYearFilingYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("QEFYNAnswerID", SqlDbType.Int, ParameterDirection.Input, QEFYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("QEFForeignPartnershipYNAnswerID", SqlDbType.Int, ParameterDirection.Input, QEFForeignPartnershipYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("MarkToMarketYNAnswerID", SqlDbType.Int, ParameterDirection.Input, MarkToMarketYNAnswerID))
                ' StartOfYearNoOfUnits and the other Decimal? arguments are sent as
                ' SqlDbType.Decimal. No precision or scale is given in this call.
                lpSQLParameters.Add(ParameterHelper.CreateParameter("StartOfYearNoOfUnits", SqlDbType.Decimal, ParameterDirection.Input, StartOfYearNoOfUnits))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("AcquiredDate", SqlDbType.Date, ParameterDirection.Input, AcquiredDate))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("StartOfYearValue", SqlDbType.Decimal, ParameterDirection.Input, StartOfYearValue))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("SoldYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SoldYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("SaleInCapitalGainYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SaleInCapitalGainYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("AdditionalYNAnswerID", SqlDbType.Int, ParameterDirection.Input, AdditionalYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("AdditionalNoOfUnits", SqlDbType.Decimal, ParameterDirection.Input, AdditionalNoOfUnits))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("AdditionDate", SqlDbType.Date, ParameterDirection.Input, AdditionDate))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("AdditionalValue", SqlDbType.Decimal, ParameterDirection.Input, AdditionalValue))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("EndOfYearValue", SqlDbType.Decimal, ParameterDirection.Input, EndOfYearValue))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("UnreversedIinclusionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, UnreversedIinclusionYNAnswerID))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("DistributionAmt", SqlDbType.Decimal, ParameterDirection.Input, DistributionAmt))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("DistributionDate", SqlDbType.Date, ParameterDirection.Input, DistributionDate))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("PastDistributionYear1Amt", SqlDbType.Decimal, ParameterDirection.Input, PastDistributionYear1Amt))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("PastDistributionYear2Amt", SqlDbType.Decimal, ParameterDirection.Input, PastDistributionYear2Amt))
                lpSQLParameters.Add(ParameterHelper.CreateParameter("PastDistributionYear3Amt", SqlDbType.Decimal, ParameterDirection.Input, PastDistributionYear3Amt))
                ' WebUID is the last parameter sent to the procedure. ClientID is not sent at all;
                ' it is used only for the row-security check further down.
                lpSQLParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                ' The result is built before the security checks so that every early return
                ' carries the procedure name and parameters.
                Dim prResult As New ProcResult() With {
                    .ProcName = "usp_SaveTaxPFIC",
                    .RootName = "TaxPFIC",
                    .Parameters = lpSQLParameters,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' With row security on, a call without WebUID ends here before any write. The last
                ' Finalise argument is True only on this path.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    prResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return prResult
                End If

                ' The checks run in a fixed order, and each failure returns at once: user lookup,
                ' then role permission for the user's role ID, then row security for ClientID.
                ' When WebUID is Nothing and row security is off, all of them are skipped.
                If WebUID IsNot Nothing Then
                    ' Success is the only test before the user row is read by index. An empty user
                    ' result reported as successful would therefore throw, and that exception
                    ' would leave Save through the outer Finally rather than through prResult.
                    Dim cci As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not cci.Success Then
                        ' compositeUsername is still Nothing here, so a failed user lookup is
                        ' reported without a user name and with the lookup's own error text.
                        prResult.Finalise(compositeUsername, Nothing, cci.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return prResult
                    End If
                    ' The same first row supplies the user name, the user's change-log setting and
                    ' the role ID, read in that order, so no second user query is needed.
                    compositeUsername = cci.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's own change-log setting replaces the global one read at entry.
                    hasChangeLog = cci.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' 561 is passed as it stands, together with the role ID from the user row.
                    ' Delete passes the same value.
                    cci = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cci.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    ' A role lookup that fails and one that succeeds with no rows are reported
                    ' differently. The first passes the lookup's own ExtendedErrorMessage, and the
                    ' second passes the fixed role-security message below.
                    If Not cci.Success Then
                        prResult.Finalise(compositeUsername, Nothing, cci.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return prResult
                    End If

                    ' An empty result from the role lookup means no permission, even though the
                    ' lookup itself succeeded.
                    If GeneralHelpers.IsEmpty(cci.Data) Then
                        prResult.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return prResult
                    End If

                    ' RowSecurity.Get receives ClientID and WebUID together with the fixed flags
                    ' True and False, the same arguments that Delete passes.
                    cci = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not cci.Success Then
                        prResult.Finalise(compositeUsername, Nothing, cci.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return prResult
                    End If

                    ' An empty result from the row-security lookup means no permission. ClientID
                    ' is optional and is passed on as given, including Nothing.
                    If GeneralHelpers.IsEmpty(cci.Data) Then
                        prResult.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return prResult
                    End If
                End If

                ' The hourglass is shown only once every check has passed, so a refused save never
                ' shows it.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The helper is created even when change logging is off, and then no Compare call
                ' reaches it. Save gives it isUpdated as the first flag, whereas Delete builds its
                ' helper with True in the second position.
                Dim cl As New ChangeLogHelper(isUpdated, False, False)
                ' compareTaxPFIC is assigned only for an update with logging on. For an insert, or
                ' with logging off, it stays Nothing and is not read.
                Dim compareTaxPFIC As CacheItem = Nothing
                ' compared_TaxReturnID is filled only after a successful save, from the saved row,
                ' for the log header. compared_TaxReturnID_1 holds the stored value used in the
                ' field comparison.
                Dim compared_TaxReturnID As Integer? = Nothing
                ' The tax return description is looked up only after a successful save, and only
                ' when the saved row gives a TaxReturnID. Otherwise it stays Nothing in the log
                ' header.
                Dim compared_TaxReturn_Desc As String = Nothing
                ' Every compared_ variable starts as Nothing, which is the old value an insert is
                ' compared against. An update overwrites them from the stored row.
                Dim compared_TaxPFICID As Integer? = Nothing
                Dim compared_TaxReturnID_1 As Integer? = Nothing
                Dim compared_PFICName As String = Nothing
                Dim compared_TSJTypeID As Integer? = Nothing
                Dim compared_Form8621FiledYNAnswerID As Integer? = Nothing
                Dim compared_AccountRef As String = Nothing
                Dim compared_AddressID As Integer? = Nothing
                Dim compared_CountryID As Integer? = Nothing
                Dim compared_CurrencyID As Integer? = Nothing
                Dim compared_StartDate As Date? = Nothing
                Dim compared_EndDate As Date? = Nothing
                Dim compared_PFICDesc As String = Nothing
                Dim compared_FirstYearAcquiredYNAnswerID As Integer? = Nothing
                Dim compared_FirstYearTradedYNAnswerID As Integer? = Nothing
                Dim compared_FirstYearFilingYNAnswerID As Integer? = Nothing
                Dim compared_QEFYNAnswerID As Integer? = Nothing
                Dim compared_QEFForeignPartnershipYNAnswerID As Integer? = Nothing
                Dim compared_MarkToMarketYNAnswerID As Integer? = Nothing
                Dim compared_StartOfYearNoOfUnits As Decimal? = Nothing
                Dim compared_AcquiredDate As Date? = Nothing
                Dim compared_StartOfYearValue As Decimal? = Nothing
                Dim compared_SoldYNAnswerID As Integer? = Nothing
                Dim compared_SaleInCapitalGainYNAnswerID As Integer? = Nothing
                Dim compared_AdditionalYNAnswerID As Integer? = Nothing
                Dim compared_AdditionalNoOfUnits As Decimal? = Nothing
                Dim compared_AdditionDate As Date? = Nothing
                Dim compared_AdditionalValue As Decimal? = Nothing
                Dim compared_EndOfYearValue As Decimal? = Nothing
                Dim compared_UnreversedIinclusionYNAnswerID As Integer? = Nothing
                Dim compared_DistributionAmt As Decimal? = Nothing
                Dim compared_DistributionDate As Date? = Nothing
                Dim compared_PastDistributionYear1Amt As Decimal? = Nothing
                Dim compared_PastDistributionYear2Amt As Decimal? = Nothing
                Dim compared_PastDistributionYear3Amt As Decimal? = Nothing

                ' Change logging is decided per user when WebUID is given, and otherwise by the
                ' global RENNONOR.HasChangeLog. When it is off, no display-name lookups run and no
                ' entry is written.
                If hasChangeLog Then

                    ' isUpdated shows only whether a TaxPFICID was passed in, not whether such a
                    ' row exists. A missing row is handled by the empty-data check below.
                    If isUpdated Then
                        ' For an update, the stored values are read before the save so each field
                        ' can be compared with what is being written. If no row comes back, the
                        ' compared values stay Nothing and every field is compared against
                        ' Nothing, as for an insert. A failed read stops the save before any
                        ' write.
                        compareTaxPFIC = RENNONOR.DataLayer.TaxPFIC.Get(TaxPFICID, WebUID)
                        ' The pre-read goes through RENNONOR.DataLayer.TaxPFIC.Get, which may
                        ' answer from its cache, so the old values are whatever that read returns
                        ' at this moment. WebUID is passed so that the read runs under the same
                        ' user.
                        If Not compareTaxPFIC.Success Then
                            prResult.Finalise(Nothing, Nothing, compareTaxPFIC.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return prResult
                        End If
                        ' When no row is found, the compared values all stay Nothing.
                        If GeneralHelpers.IsNotEmpty(compareTaxPFIC.Data) Then
                            ' Field(Of Integer?) turns a DBNull column into Nothing, so a NULL
                            ' stored in the database compares the same way as a value that was
                            ' never set.
                            compared_TaxPFICID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.TAXPFICID)
                            compared_TaxReturnID_1 = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            ' Field(Of String) also returns Nothing for DBNull. A NULL name is
                            ' therefore Nothing here, while a stored empty string stays an empty
                            ' string, so Compare receives these as different inputs.
                            compared_PFICName = compareTaxPFIC.Data.Rows(0).Field(Of String)(Fields.PFICNAME)
                            compared_TSJTypeID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                            compared_Form8621FiledYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.FORM8621FILEDYNANSWERID)
                            compared_AccountRef = compareTaxPFIC.Data.Rows(0).Field(Of String)(Fields.ACCOUNTREF)
                            compared_AddressID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.ADDRESSID)
                            compared_CountryID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                            compared_CurrencyID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                            compared_StartDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.STARTDATE)
                            compared_EndDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.ENDDATE)
                            compared_PFICDesc = compareTaxPFIC.Data.Rows(0).Field(Of String)(Fields.PFICDESC)
                            compared_FirstYearAcquiredYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.FIRSTYEARACQUIREDYNANSWERID)
                            compared_FirstYearTradedYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.FIRSTYEARTRADEDYNANSWERID)
                            compared_FirstYearFilingYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.FIRSTYEARFILINGYNANSWERID)
                            compared_QEFYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.QEFYNANSWERID)
                            compared_QEFForeignPartnershipYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.QEFFOREIGNPARTNERSHIPYNANSWERID)
                            compared_MarkToMarketYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.MARKTOMARKETYNANSWERID)
                            compared_StartOfYearNoOfUnits = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.STARTOFYEARNOOFUNITS)
                            compared_AcquiredDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.ACQUIREDDATE)
                            compared_StartOfYearValue = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.STARTOFYEARVALUE)
                            compared_SoldYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.SOLDYNANSWERID)
                            compared_SaleInCapitalGainYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.SALEINCAPITALGAINYNANSWERID)
                            compared_AdditionalYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.ADDITIONALYNANSWERID)
                            compared_AdditionalNoOfUnits = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.ADDITIONALNOOFUNITS)
                            compared_AdditionDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.ADDITIONDATE)
                            compared_AdditionalValue = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.ADDITIONALVALUE)
                            compared_EndOfYearValue = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.ENDOFYEARVALUE)
                            compared_UnreversedIinclusionYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.UNREVERSEDIINCLUSIONYNANSWERID)
                            compared_DistributionAmt = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.DISTRIBUTIONAMT)
                            compared_DistributionDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.DISTRIBUTIONDATE)
                            compared_PastDistributionYear1Amt = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.PASTDISTRIBUTIONYEAR1AMT)
                            compared_PastDistributionYear2Amt = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.PASTDISTRIBUTIONYEAR2AMT)
                            compared_PastDistributionYear3Amt = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.PASTDISTRIBUTIONYEAR3AMT)
                        End If
                    End If

                    ' For an insert, both sides of this comparison are Nothing, because the new ID
                    ' exists only after the procedure has run.
                    cl.Compare(Of Integer?)("TaxPFICID",
                                            TaxPFICID,
                                            compared_TaxPFICID,
                                            Nothing,
                                            Nothing,
                                            False)

                    cl.Compare(Of Integer?)("TaxReturnID",
                                            TaxReturnID,
                                            compared_TaxReturnID_1,
                                            Nothing,
                                            Nothing,
                                            False)

                    ' The first argument is the label used for the field, not its column name.
                    ' Plain fields pass Nothing for both display values, so only the raw values
                    ' are supplied.
                    cl.Compare(Of String)("Name of PFIC",
                                          PFICName,
                                          compared_PFICName,
                                          Nothing,
                                          Nothing,
                                          False)

                    ' ID fields are logged with readable names. Each side is looked up only when
                    ' it has a value, and SafeRows with ?. gives Nothing when the lookup returns
                    ' no row. Each such field can cost two extra Get calls per save.
                    cl.Compare(Of Integer?)("Taxpayer/Spouse/Joint",
                                            TSJTypeID,
                                            compared_TSJTypeID,
                                            If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                            If(compared_TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(compared_TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                            False)

                    ' YNAnswer.Get takes the answer ID as its second argument, between two False
                    ' flags, with WebUID last, and every yes/no field below uses the same call
                    ' shape. For example, changing this answer from ID 2 to ID 1 makes two
                    ' lookups, one for each ID, and both names go to Compare along with both IDs.
                    cl.Compare(Of Integer?)("Previous Year Form Filed?",
                                            Form8621FiledYNAnswerID,
                                            compared_Form8621FiledYNAnswerID,
                                            If(Form8621FiledYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, Form8621FiledYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_Form8621FiledYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_Form8621FiledYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of String)("PFIC Account Ref",
                                          AccountRef,
                                          compared_AccountRef,
                                          Nothing,
                                          Nothing,
                                          False)

                    ' Address.Get takes only the ID and WebUID, and the readable text comes from
                    ' its FULLADDRESS column.
                    cl.Compare(Of Integer?)("Address",
                                            AddressID,
                                            compared_AddressID,
                                            If(AddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(AddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing),
                                            If(compared_AddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(compared_AddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing),
                                            False)

                    ' Country.Get takes three False flags between the ID and WebUID, and the
                    ' readable text comes from COUNTRYNAME.
                    cl.Compare(Of Integer?)("PFIC Country",
                                            CountryID,
                                            compared_CountryID,
                                            If(CountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing),
                                            If(compared_CountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(compared_CountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing),
                                            False)

                    ' The currency is shown by its CURRENCYCODE rather than by a name.
                    ' Currency.Get takes two False flags between the ID and WebUID.
                    cl.Compare(Of Integer?)("PFIC Currency",
                                            CurrencyID,
                                            compared_CurrencyID,
                                            If(CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing),
                                            If(compared_CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(compared_CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing),
                                            False)

                    ' Date fields pass True as the last Compare argument; every other field passes
                    ' False.
                    cl.Compare(Of Date?)("PFIC Start Date",
                                         StartDate,
                                         compared_StartDate,
                                         Nothing,
                                         Nothing,
                                         True)

                    cl.Compare(Of Date?)("PFIC End Date",
                                         EndDate,
                                         compared_EndDate,
                                         Nothing,
                                         Nothing,
                                         True)

                    ' PFICDesc is logged under the label Class Of Shares, so a log entry for this
                    ' field does not show the parameter name.
                    cl.Compare(Of String)("Class Of Shares",
                                          PFICDesc,
                                          compared_PFICDesc,
                                          Nothing,
                                          Nothing,
                                          False)

                    ' Fifteen fields have lookups: the TSJ type, address, country, currency and
                    ' eleven yes/no answers. Each can make two Get calls, so one update can run as
                    ' many as thirty lookups before the save itself starts, all of them outside
                    ' the inner Catch.
                    cl.Compare(Of Integer?)("First Year Acquired?",
                                            FirstYearAcquiredYNAnswerID,
                                            compared_FirstYearAcquiredYNAnswerID,
                                            If(FirstYearAcquiredYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FirstYearAcquiredYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_FirstYearAcquiredYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_FirstYearAcquiredYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of Integer?)("First Year Traded?",
                                            FirstYearTradedYNAnswerID,
                                            compared_FirstYearTradedYNAnswerID,
                                            If(FirstYearTradedYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FirstYearTradedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_FirstYearTradedYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_FirstYearTradedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of Integer?)("First Year Filing?",
                                            FirstYearFilingYNAnswerID,
                                            compared_FirstYearFilingYNAnswerID,
                                            If(FirstYearFilingYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FirstYearFilingYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_FirstYearFilingYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_FirstYearFilingYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of Integer?)("Qualified Electing Fund?",
                                            QEFYNAnswerID,
                                            compared_QEFYNAnswerID,
                                            If(QEFYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, QEFYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_QEFYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_QEFYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of Integer?)("QEF Foreign Partnership?",
                                            QEFForeignPartnershipYNAnswerID,
                                            compared_QEFForeignPartnershipYNAnswerID,
                                            If(QEFForeignPartnershipYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, QEFForeignPartnershipYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_QEFForeignPartnershipYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_QEFForeignPartnershipYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of Integer?)("Mark to Market?",
                                            MarkToMarketYNAnswerID,
                                            compared_MarkToMarketYNAnswerID,
                                            If(MarkToMarketYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, MarkToMarketYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_MarkToMarketYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_MarkToMarketYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    ' Numeric fields such as this one pass Nothing for both display values, so
                    ' Compare receives the raw Decimal values.
                    cl.Compare(Of Decimal?)("Start Of Year Units",
                                            StartOfYearNoOfUnits,
                                            compared_StartOfYearNoOfUnits,
                                            Nothing,
                                            Nothing,
                                            False)

                    ' AcquiredDate is logged under the label Originally Held From.
                    cl.Compare(Of Date?)("Originally Held From",
                                         AcquiredDate,
                                         compared_AcquiredDate,
                                         Nothing,
                                         Nothing,
                                         True)

                    ' StartOfYearValue is logged under the label Start Of Year Adjusted Cost.
                    cl.Compare(Of Decimal?)("Start Of Year Adjusted Cost",
                                            StartOfYearValue,
                                            compared_StartOfYearValue,
                                            Nothing,
                                            Nothing,
                                            False)

                    cl.Compare(Of Integer?)("Units Sold?",
                                            SoldYNAnswerID,
                                            compared_SoldYNAnswerID,
                                            If(SoldYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SoldYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_SoldYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_SoldYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of Integer?)("Capital Gains Sale?",
                                            SaleInCapitalGainYNAnswerID,
                                            compared_SaleInCapitalGainYNAnswerID,
                                            If(SaleInCapitalGainYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SaleInCapitalGainYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_SaleInCapitalGainYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_SaleInCapitalGainYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    ' AdditionalYNAnswerID is logged under the label Units Aquired?, followed by
                    ' the additional units, date and value that belong with it.
                    cl.Compare(Of Integer?)("Units Aquired?",
                                            AdditionalYNAnswerID,
                                            compared_AdditionalYNAnswerID,
                                            If(AdditionalYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, AdditionalYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_AdditionalYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_AdditionalYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of Decimal?)("Additional No Of Units",
                                            AdditionalNoOfUnits,
                                            compared_AdditionalNoOfUnits,
                                            Nothing,
                                            Nothing,
                                            False)

                    cl.Compare(Of Date?)("Additional Units Date Acquired",
                                         AdditionDate,
                                         compared_AdditionDate,
                                         Nothing,
                                         Nothing,
                                         True)

                    cl.Compare(Of Decimal?)("Additional Units Value",
                                            AdditionalValue,
                                            compared_AdditionalValue,
                                            Nothing,
                                            Nothing,
                                            False)

                    ' EndOfYearValue is logged under the label E.O.Y Share Value.
                    cl.Compare(Of Decimal?)("E.O.Y Share Value",
                                            EndOfYearValue,
                                            compared_EndOfYearValue,
                                            Nothing,
                                            Nothing,
                                            False)

                    ' UnreversedIinclusionYNAnswerID is logged under the label Unreversed
                    ' Inclusions?, with both answer names looked up in the same way as the other
                    ' yes/no fields.
                    cl.Compare(Of Integer?)("Unreversed Inclusions?",
                                            UnreversedIinclusionYNAnswerID,
                                            compared_UnreversedIinclusionYNAnswerID,
                                            If(UnreversedIinclusionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, UnreversedIinclusionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            If(compared_UnreversedIinclusionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_UnreversedIinclusionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                            False)

                    cl.Compare(Of Decimal?)("Distribution Amount",
                                            DistributionAmt,
                                            compared_DistributionAmt,
                                            Nothing,
                                            Nothing,
                                            False)

                    cl.Compare(Of Date?)("Distribution Date",
                                         DistributionDate,
                                         compared_DistributionDate,
                                         Nothing,
                                         Nothing,
                                         True)

                    cl.Compare(Of Decimal?)("Past Distribution Year 1",
                                            PastDistributionYear1Amt,
                                            compared_PastDistributionYear1Amt,
                                            Nothing,
                                            Nothing,
                                            False)

                    cl.Compare(Of Decimal?)("Past Distribution Year 2",
                                            PastDistributionYear2Amt,
                                            compared_PastDistributionYear2Amt,
                                            Nothing,
                                            Nothing,
                                            False)

                    ' This is the last of thirty-four comparisons. Nothing has been written to the
                    ' database yet, so any refusal or failed read above leaves the stored row
                    ' unchanged.
                    cl.Compare(Of Decimal?)("Past Distribution Year 3",
                                            PastDistributionYear3Amt,
                                            compared_PastDistributionYear3Amt,
                                            Nothing,
                                            Nothing,
                                            False)

                End If

                ' The connection is created only after every check and comparison, so a refused
                ' save or a failed pre-read never opens one.
                Dim sqlCon As New Connection
                Dim sqlCom As SqlCommand
                ' These ticks are taken after the comparisons, so the start time given to Finalise
                ' leaves out the pre-read and all the display-name lookups.
                Dim startDT As Long = Date.Now.Ticks

                ' Only this inner block catches. A failure anywhere in it, including the
                ' cache-expiry record, ends in a failed prResult, and the Finally still runs the
                ' cache-expiry and change-log steps afterwards.
                Try

                    If Not sqlCon.OpenConn(_appDbCredentials.Server,
                                           _appDbCredentials.Database,
                                           _appDbCredentials.UserName,
                                           _appDbCredentials.Password) Then
                        Throw New Exception(sqlCon.ConnectionError)
                    End If

                    ' The timeout comes from key 19047, the same key given to
                    ' DBWebCacheExpiry.Save below. Get uses 19046 and Delete uses 19045.
                    sqlCom = New SqlCommand With {
                        .Connection = sqlCon.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxPFIC),
                        .CommandText = prResult.ProcName
                    }
                    ' The array is built from the same list that is stored on prResult.Parameters,
                    ' so after the call the output value of TaxPFICID can also be seen through
                    ' prResult.
                    sqlCom.Parameters.AddRange(lpSQLParameters.ToArray)

                    ' The affected-row count that ExecuteNonQuery returns is not used. Success is
                    ' judged by the ID that comes back in TaxPFICID.
                    sqlCom.ExecuteNonQuery()

                    ' The returned ID is required. A DBNull here is turned into an exception so
                    ' the general Catch records the save as failed. The lookup uses the name
                    ' "@TaxPFICID", so the name CreateParameter gives this parameter must match
                    ' it.
                    If sqlCom.Parameters("@TaxPFICID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxPFICID")
                    Else
                        ' For example, an insert that creates row 42 leaves 42 in the output
                        ' parameter, and ReturnValue becomes 42. DirectCast accepts the boxed
                        ' Integer that an Int parameter returns and wraps it as an Integer?.
                        prResult.ReturnValue = DirectCast(sqlCom.Parameters("@TaxPFICID").Value, Integer?)
                    End If

                    ' The web cache expiry is recorded only when not running in the web
                    ' application.
                    If Not RENNONOR.IsWeb Then
                        ' This call sits inside the inner Try, so if it throws, the save is
                        ' reported as failed even though the procedure has already written the
                        ' row.
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxPFIC)
                    End If

                    ' Success is recorded only after the returned ID and the cache-expiry record
                    ' are both in place.
                    prResult.Finalise(compositeUsername, startDT, Nothing, Nothing, Nothing, False)

                Catch e As SqlException
                    ' Neither Catch clears ReturnValue, so a failed result can still carry the
                    ' saved ID when the error came after the procedure ran.
                    prResult.Finalise(compositeUsername, startDT, Nothing, Nothing, e, False)
                Catch ex As Exception
                    prResult.Finalise(compositeUsername, startDT, Nothing, ex, Nothing, False)

                Finally
                    ' Related cache is expired in the Finally, so it happens whether or not the
                    ' save succeeded. It also happens before the change-log step reads the saved
                    ' row back through Get.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' This runs in the Finally, after Finalise, so an entry is written only when
                    ' the save succeeded and cl.HasChanges is True. The saved row is read again by
                    ' the returned ID, which for an insert is the new ID, to get the full name and
                    ' tax return for the entry header. The action is 2 for an update and 1 for an
                    ' insert. Delete passes 3.
                    If hasChangeLog Then
                        If prResult.Success AndAlso cl.HasChanges Then
                            ' ReturnValue is the ID the procedure handed back, so for an insert
                            ' this fetches the row just created. WebUID is passed so the re-read
                            ' runs under the same user as the save.
                            Dim previousCCI As CacheItem = RENNONOR.DataLayer.TaxPFIC.Get(prResult.ReturnValue, WebUID)
                            ' SafeRows returns Nothing when the re-read gave no row, and ?. then
                            ' yields Nothing. Both the header tax return and the full name then
                            ' fall back to Nothing instead of throwing.
                            compared_TaxReturnID = GeneralHelpers.SafeRows(previousCCI.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                            If compared_TaxReturnID IsNot Nothing Then
                                ' The description lookup is skipped when the saved row has no
                                ' TaxReturnID, which leaves the header with neither the ID nor the
                                ' description.
                                compared_TaxReturn_Desc = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(compared_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                            End If

                            ' The arguments are, in order: Nothing, the action, the change text
                            ' collected by cl, the saved ID, the row's full name, the tax return
                            ' ID and its description, the TaxPFIC log key, WebUID and two
                            ' Nothings. Because this runs in the Finally, after the Catch blocks,
                            ' an exception from it does not become a failed prResult but passes
                            ' out of Save to the caller.
                            RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                          If(isUpdated, 2, 1),
                                                          cl.ChangeText,
                                                          prResult.ReturnValue,
                                                          GeneralHelpers.SafeRows(previousCCI.Data, 0)?.Field(Of String)(Fields.TAXPFICFULLNAME),
                                                          compared_TaxReturnID,
                                                          compared_TaxReturn_Desc,
                                                          Enums.DBChangeLogKey.TaxPFIC,
                                                          WebUID,
                                                          Nothing,
                                                          Nothing)
                        End If
                    End If

                    ' The connection is closed last, after the change log has been written.
                    If sqlCon IsNot Nothing Then sqlCon.CloseConn()
                    ' Dispose follows the close whether or not the save succeeded.
                    sqlCon.Dispose()
                End Try

                ' Failures inside the inner Try are reported through prResult rather than thrown.
                Return prResult

            Finally
                ' The hourglass is hidden on every exit, including the early returns made before
                ' it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one TaxPFIC row through usp_DeleteTaxPFIC, after the same checks as Save. With
        ''' change logging on, the row is read first so the log can record what was removed.
        ''' </summary>
        Public Function Delete(ByVal TaxPFICID As Integer?, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As ProcResult

            ' The list holds only the ID and WebUID. As in Save, the same list is stored on
            ' prResult for reporting and added to the command.
            Dim lpSQLParameters As New List(Of SqlParameter)
            Dim compositeUsername As String = Nothing
            ' When WebUID is Nothing and row security is off, this global value alone decides
            ' whether the row is read and logged before the delete.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            ' The activity time is stamped before any check, so refused deletes count as activity
            ' too.
            RENNONOR.LastActivityDateTime = Date.Now

            ' The outer Try has only a Finally. The pre-delete read, the tax-return lookup and the
            ' display-name lookups all run outside the inner Catch, so an exception from any of
            ' them reaches the caller instead of being reported in prResult.
            Try

                ' TaxPFICID is an Input parameter here, unlike in Save, because the delete hands
                ' no ID back. A Nothing ID is still sent, and what the procedure does with it is
                ' decided by the procedure.
                lpSQLParameters.Add(ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.Input, TaxPFICID))
                ' WebUID is sent as well. ClientID is not sent to the procedure; it is used only
                ' in the row-security check.
                lpSQLParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                ' ProcType is DELETE here, where Save sets SAVE. The procedure name on prResult
                ' also becomes the command text below.
                Dim prResult As New ProcResult() With {
                    .ProcName = "usp_DeleteTaxPFIC",
                    .RootName = "TaxPFIC",
                    .Parameters = lpSQLParameters,
                    .ProcType = Enums.ProcType.DELETE
                }

                ' With row security on, a call without WebUID ends here before anything is
                ' deleted. The last Finalise argument is True only on this path.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    prResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return prResult
                End If

                ' These are the same checks, in the same order, as in Save. A delete is refused
                ' with the same "edit" messages.
                If WebUID IsNot Nothing Then
                    Dim cci As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not cci.Success Then
                        prResult.Finalise(compositeUsername, Nothing, cci.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return prResult
                    End If
                    compositeUsername = cci.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's own change-log setting replaces the global one read at entry.
                    hasChangeLog = cci.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' The role check passes the same fixed first argument as Save, with the role
                    ' ID read from the same user row. A failed lookup and an empty one are again
                    ' reported differently.
                    cci = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cci.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not cci.Success Then
                        prResult.Finalise(compositeUsername, Nothing, cci.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return prResult
                    End If

                    If GeneralHelpers.IsEmpty(cci.Data) Then
                        prResult.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return prResult
                    End If

                    ' ClientID appears only in this call and nowhere else in Delete.
                    cci = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not cci.Success Then
                        prResult.Finalise(compositeUsername, Nothing, cci.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return prResult
                    End If

                    If GeneralHelpers.IsEmpty(cci.Data) Then
                        prResult.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return prResult
                    End If
                End If

                ' The hourglass is shown only after all checks pass, so a refused delete never
                ' shows it.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' This helper is built with True in its second position, where Save passes
                ' isUpdated in its first. It is created even when logging is off, and then no
                ' Compare call reaches it.
                Dim cl As New ChangeLogHelper(False, True, False)
                ' compareTaxPFIC is assigned only when logging is on. With logging off it stays
                ' Nothing, and the later log step is skipped because it tests hasChangeLog first.
                Dim compareTaxPFIC As CacheItem = Nothing
                Dim compared_TaxReturnID As Integer? = Nothing
                Dim compared_TaxReturn_Desc As String = Nothing
                ' The compared_ variables are filled only when the pre-read returns a row.
                ' Otherwise they stay Nothing and are never read, since the comparisons sit inside
                ' the same check.
                Dim compared_TaxPFICID As Integer? = Nothing
                Dim compared_TaxReturnID_1 As Integer? = Nothing
                Dim compared_PFICName As String = Nothing
                Dim compared_TSJTypeID As Integer? = Nothing
                Dim compared_Form8621FiledYNAnswerID As Integer? = Nothing
                Dim compared_AccountRef As String = Nothing
                Dim compared_AddressID As Integer? = Nothing
                Dim compared_CountryID As Integer? = Nothing
                Dim compared_CurrencyID As Integer? = Nothing
                Dim compared_StartDate As Date? = Nothing
                Dim compared_EndDate As Date? = Nothing
                Dim compared_PFICDesc As String = Nothing
                Dim compared_FirstYearAcquiredYNAnswerID As Integer? = Nothing
                Dim compared_FirstYearTradedYNAnswerID As Integer? = Nothing
                Dim compared_FirstYearFilingYNAnswerID As Integer? = Nothing
                Dim compared_QEFYNAnswerID As Integer? = Nothing
                Dim compared_QEFForeignPartnershipYNAnswerID As Integer? = Nothing
                Dim compared_MarkToMarketYNAnswerID As Integer? = Nothing
                Dim compared_StartOfYearNoOfUnits As Decimal? = Nothing
                Dim compared_AcquiredDate As Date? = Nothing
                Dim compared_StartOfYearValue As Decimal? = Nothing
                Dim compared_SoldYNAnswerID As Integer? = Nothing
                Dim compared_SaleInCapitalGainYNAnswerID As Integer? = Nothing
                Dim compared_AdditionalYNAnswerID As Integer? = Nothing
                Dim compared_AdditionalNoOfUnits As Decimal? = Nothing
                Dim compared_AdditionDate As Date? = Nothing
                Dim compared_AdditionalValue As Decimal? = Nothing
                Dim compared_EndOfYearValue As Decimal? = Nothing
                Dim compared_UnreversedIinclusionYNAnswerID As Integer? = Nothing
                Dim compared_DistributionAmt As Decimal? = Nothing
                Dim compared_DistributionDate As Date? = Nothing
                Dim compared_PastDistributionYear1Amt As Decimal? = Nothing
                Dim compared_PastDistributionYear2Amt As Decimal? = Nothing
                Dim compared_PastDistributionYear3Amt As Decimal? = Nothing

                ' With logging off, no pre-read is made, so nothing here checks that the row
                ' exists before the delete runs.
                If hasChangeLog Then

                    ' The current row must be read before the delete runs, because afterwards
                    ' there is nothing left to describe. A failed read ends the call before
                    ' anything is deleted.
                    compareTaxPFIC = RENNONOR.DataLayer.TaxPFIC.Get(TaxPFICID, WebUID)
                    If Not compareTaxPFIC.Success Then
                        prResult.Finalise(Nothing, Nothing, compareTaxPFIC.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return prResult
                    End If

                    ' The tax return comes from the row as it was before the delete, for the log
                    ' header. SafeRows gives Nothing when no row came back, and then no
                    ' description is looked up.
                    compared_TaxReturnID = GeneralHelpers.SafeRows(compareTaxPFIC.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If compared_TaxReturnID IsNot Nothing Then
                        ' The description comes from the TAXRETURNFULLNAME column of
                        ' TaxReturn_Simple. If that lookup returns no row, SafeRows and ?. leave
                        ' it as Nothing.
                        compared_TaxReturn_Desc = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(compared_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If

                    ' When the pre-read gives no row, none of the comparisons below run, so cl
                    ' collects nothing for this call.
                    If GeneralHelpers.IsNotEmpty(compareTaxPFIC.Data) Then
                        compared_TaxPFICID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.TAXPFICID)
                        compared_TaxReturnID_1 = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        compared_PFICName = compareTaxPFIC.Data.Rows(0).Field(Of String)(Fields.PFICNAME)
                        compared_TSJTypeID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                        compared_Form8621FiledYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.FORM8621FILEDYNANSWERID)
                        compared_AccountRef = compareTaxPFIC.Data.Rows(0).Field(Of String)(Fields.ACCOUNTREF)
                        compared_AddressID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.ADDRESSID)
                        compared_CountryID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                        compared_CurrencyID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                        compared_StartDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.STARTDATE)
                        compared_EndDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.ENDDATE)
                        compared_PFICDesc = compareTaxPFIC.Data.Rows(0).Field(Of String)(Fields.PFICDESC)
                        compared_FirstYearAcquiredYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.FIRSTYEARACQUIREDYNANSWERID)
                        compared_FirstYearTradedYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.FIRSTYEARTRADEDYNANSWERID)
                        compared_FirstYearFilingYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.FIRSTYEARFILINGYNANSWERID)
                        compared_QEFYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.QEFYNANSWERID)
                        compared_QEFForeignPartnershipYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.QEFFOREIGNPARTNERSHIPYNANSWERID)
                        compared_MarkToMarketYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.MARKTOMARKETYNANSWERID)
                        compared_StartOfYearNoOfUnits = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.STARTOFYEARNOOFUNITS)
                        compared_AcquiredDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.ACQUIREDDATE)
                        compared_StartOfYearValue = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.STARTOFYEARVALUE)
                        compared_SoldYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.SOLDYNANSWERID)
                        compared_SaleInCapitalGainYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.SALEINCAPITALGAINYNANSWERID)
                        compared_AdditionalYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.ADDITIONALYNANSWERID)
                        compared_AdditionalNoOfUnits = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.ADDITIONALNOOFUNITS)
                        compared_AdditionDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.ADDITIONDATE)
                        compared_AdditionalValue = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.ADDITIONALVALUE)
                        compared_EndOfYearValue = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.ENDOFYEARVALUE)
                        compared_UnreversedIinclusionYNAnswerID = compareTaxPFIC.Data.Rows(0).Field(Of Integer?)(Fields.UNREVERSEDIINCLUSIONYNANSWERID)
                        compared_DistributionAmt = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.DISTRIBUTIONAMT)
                        compared_DistributionDate = compareTaxPFIC.Data.Rows(0).Field(Of Date?)(Fields.DISTRIBUTIONDATE)
                        compared_PastDistributionYear1Amt = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.PASTDISTRIBUTIONYEAR1AMT)
                        compared_PastDistributionYear2Amt = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.PASTDISTRIBUTIONYEAR2AMT)
                        compared_PastDistributionYear3Amt = compareTaxPFIC.Data.Rows(0).Field(Of Decimal?)(Fields.PASTDISTRIBUTIONYEAR3AMT)

                        ' Every field is compared with Nothing as the new value, so the entry
                        ' lists the values the row held when it was removed.
                        cl.Compare(Of Integer?)("TaxPFICID",
                                                Nothing,
                                                compared_TaxPFICID,
                                                Nothing,
                                                Nothing,
                                                False)

                        ' Here compared_TaxReturnID_1 and compared_TaxReturnID come from the same
                        ' column of the same row and hold the same value. The first feeds the
                        ' comparison and the second feeds the log header.
                        cl.Compare(Of Integer?)("TaxReturnID",
                                                Nothing,
                                                compared_TaxReturnID_1,
                                                Nothing,
                                                Nothing,
                                                False)

                        cl.Compare(Of String)("Name of PFIC",
                                              Nothing,
                                              compared_PFICName,
                                              Nothing,
                                              Nothing,
                                              False)

                        ' Only the old side gets a display name here. The new side's ID and name
                        ' are both Nothing, so each lookup field costs one Get call instead of the
                        ' two it can cost in Save.
                        cl.Compare(Of Integer?)("Taxpayer/Spouse/Joint",
                                                Nothing,
                                                compared_TSJTypeID,
                                                Nothing,
                                                If(compared_TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(compared_TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                                False)

                        ' Across the fifteen lookup fields (the TSJ type, address, country,
                        ' currency and eleven yes/no answers), up to fifteen Get calls run before
                        ' the delete.
                        cl.Compare(Of Integer?)("Previous Year Form Filed?",
                                                Nothing,
                                                compared_Form8621FiledYNAnswerID,
                                                Nothing,
                                                If(compared_Form8621FiledYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_Form8621FiledYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of String)("PFIC Account Ref",
                                              Nothing,
                                              compared_AccountRef,
                                              Nothing,
                                              Nothing,
                                              False)

                        cl.Compare(Of Integer?)("Address",
                                                Nothing,
                                                compared_AddressID,
                                                Nothing,
                                                If(compared_AddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(compared_AddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("PFIC Country",
                                                Nothing,
                                                compared_CountryID,
                                                Nothing,
                                                If(compared_CountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(compared_CountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("PFIC Currency",
                                                Nothing,
                                                compared_CurrencyID,
                                                Nothing,
                                                If(compared_CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(compared_CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing),
                                                False)

                        cl.Compare(Of Date?)("PFIC Start Date",
                                             Nothing,
                                             compared_StartDate,
                                             Nothing,
                                             Nothing,
                                             True)

                        cl.Compare(Of Date?)("PFIC End Date",
                                             Nothing,
                                             compared_EndDate,
                                             Nothing,
                                             Nothing,
                                             True)

                        cl.Compare(Of String)("Class Of Shares",
                                              Nothing,
                                              compared_PFICDesc,
                                              Nothing,
                                              Nothing,
                                              False)

                        cl.Compare(Of Integer?)("First Year Acquired?",
                                                Nothing,
                                                compared_FirstYearAcquiredYNAnswerID,
                                                Nothing,
                                                If(compared_FirstYearAcquiredYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_FirstYearAcquiredYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("First Year Traded?",
                                                Nothing,
                                                compared_FirstYearTradedYNAnswerID,
                                                Nothing,
                                                If(compared_FirstYearTradedYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_FirstYearTradedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("First Year Filing?",
                                                Nothing,
                                                compared_FirstYearFilingYNAnswerID,
                                                Nothing,
                                                If(compared_FirstYearFilingYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_FirstYearFilingYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("Qualified Electing Fund?",
                                                Nothing,
                                                compared_QEFYNAnswerID,
                                                Nothing,
                                                If(compared_QEFYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_QEFYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("QEF Foreign Partnership?",
                                                Nothing,
                                                compared_QEFForeignPartnershipYNAnswerID,
                                                Nothing,
                                                If(compared_QEFForeignPartnershipYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_QEFForeignPartnershipYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("Mark to Market?",
                                                Nothing,
                                                compared_MarkToMarketYNAnswerID,
                                                Nothing,
                                                If(compared_MarkToMarketYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_MarkToMarketYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        ' StartOfYearNoOfUnits is logged under the label Start Of Year Units with
                        ' no display value, the same as in Save.
                        cl.Compare(Of Decimal?)("Start Of Year Units",
                                                Nothing,
                                                compared_StartOfYearNoOfUnits,
                                                Nothing,
                                                Nothing,
                                                False)

                        cl.Compare(Of Date?)("Originally Held From",
                                             Nothing,
                                             compared_AcquiredDate,
                                             Nothing,
                                             Nothing,
                                             True)

                        cl.Compare(Of Decimal?)("Start Of Year Adjusted Cost",
                                                Nothing,
                                                compared_StartOfYearValue,
                                                Nothing,
                                                Nothing,
                                                False)

                        cl.Compare(Of Integer?)("Units Sold?",
                                                Nothing,
                                                compared_SoldYNAnswerID,
                                                Nothing,
                                                If(compared_SoldYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_SoldYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("Capital Gains Sale?",
                                                Nothing,
                                                compared_SaleInCapitalGainYNAnswerID,
                                                Nothing,
                                                If(compared_SaleInCapitalGainYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_SaleInCapitalGainYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Integer?)("Units Aquired?",
                                                Nothing,
                                                compared_AdditionalYNAnswerID,
                                                Nothing,
                                                If(compared_AdditionalYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_AdditionalYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Decimal?)("Additional No Of Units",
                                                Nothing,
                                                compared_AdditionalNoOfUnits,
                                                Nothing,
                                                Nothing,
                                                False)

                        cl.Compare(Of Date?)("Additional Units Date Acquired",
                                             Nothing,
                                             compared_AdditionDate,
                                             Nothing,
                                             Nothing,
                                             True)

                        cl.Compare(Of Decimal?)("Additional Units Value",
                                                Nothing,
                                                compared_AdditionalValue,
                                                Nothing,
                                                Nothing,
                                                False)

                        cl.Compare(Of Decimal?)("E.O.Y Share Value",
                                                Nothing,
                                                compared_EndOfYearValue,
                                                Nothing,
                                                Nothing,
                                                False)

                        cl.Compare(Of Integer?)("Unreversed Inclusions?",
                                                Nothing,
                                                compared_UnreversedIinclusionYNAnswerID,
                                                Nothing,
                                                If(compared_UnreversedIinclusionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, compared_UnreversedIinclusionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                False)

                        cl.Compare(Of Decimal?)("Distribution Amount",
                                                Nothing,
                                                compared_DistributionAmt,
                                                Nothing,
                                                Nothing,
                                                False)

                        cl.Compare(Of Date?)("Distribution Date",
                                             Nothing,
                                             compared_DistributionDate,
                                             Nothing,
                                             Nothing,
                                             True)

                        cl.Compare(Of Decimal?)("Past Distribution Year 1",
                                                Nothing,
                                                compared_PastDistributionYear1Amt,
                                                Nothing,
                                                Nothing,
                                                False)

                        cl.Compare(Of Decimal?)("Past Distribution Year 2",
                                                Nothing,
                                                compared_PastDistributionYear2Amt,
                                                Nothing,
                                                Nothing,
                                                False)

                        ' After this last of thirty-four comparisons, nothing has been deleted
                        ' yet. The entry built from them is written only after the delete
                        ' succeeds.
                        cl.Compare(Of Decimal?)("Past Distribution Year 3",
                                                Nothing,
                                                compared_PastDistributionYear3Amt,
                                                Nothing,
                                                Nothing,
                                                False)
                    End If

                End If

                ' The timeout comes from key 19045, which is also given to DBWebCacheExpiry.Save
                ' after the delete.
                Dim sqlCon As New Connection
                ' These ticks are taken after the pre-read and the comparisons, just before the
                ' connection is opened.
                Dim startDT As Long = Date.Now.Ticks

                ' Only this inner block catches. A failure in the open, the delete, the
                ' cache-expiry record or the log entry ends in a failed prResult.
                Try

                    If Not sqlCon.OpenConn(_appDbCredentials.Server,
                                           _appDbCredentials.Database,
                                           _appDbCredentials.UserName,
                                           _appDbCredentials.Password) Then
                        Throw New Exception(sqlCon.ConnectionError)
                    End If

                    ' The timeout is looked up for usp_DeleteTaxPFIC itself, and CommandTimeout
                    ' counts seconds here as it does in Get and Save.
                    Dim sqlCom As New SqlCommand With {
                        .Connection = sqlCon.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxPFIC),
                        .CommandText = prResult.ProcName
                    }

                    sqlCom.Parameters.AddRange(lpSQLParameters.ToArray)

                    ' The affected-row count is not read and no output value is checked, so a
                    ' delete that matches no row still ends as a success unless the procedure
                    ' raises an error.
                    sqlCom.ExecuteNonQuery()

                    If Not RENNONOR.IsWeb Then
                        ' The cache-expiry record is made before the log entry, so a failure in
                        ' ChangeLog.Save comes after that record has already been written.
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxPFIC)
                    End If

                    ' The log entry is written inside the Try, after ExecuteNonQuery has returned
                    ' and before Finalise. An exception from it goes to the same handlers as one
                    ' from the delete itself. compareTaxPFIC is always assigned when hasChangeLog
                    ' is True, because a failed read has already returned. Only its Data can be
                    ' empty, and then no entry is written.
                    If hasChangeLog Then
                        If GeneralHelpers.IsNotEmpty(compareTaxPFIC.Data) Then
                            ' The logged ID is compared_TaxPFICID, read from the removed row. The
                            ' full name comes straight from that row's first entry, which
                            ' IsNotEmpty has just confirmed is there.
                            RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                          Enums.ChangeLogType.D,
                                                          cl.ChangeText,
                                                          compared_TaxPFICID,
                                                          compareTaxPFIC.Data.Rows(0).Field(Of String)(Fields.TAXPFICFULLNAME),
                                                          compared_TaxReturnID,
                                                          compared_TaxReturn_Desc,
                                                          Enums.DBChangeLogKey.TaxPFIC,
                                                          WebUID,
                                                          Nothing,
                                                          Nothing)
                        End If
                    End If

                    ' Success is recorded only after the log entry, so a failed result does not
                    ' prove that the row is still in the database.
                    prResult.Finalise(compositeUsername, startDT, Nothing, Nothing, Nothing, False)

                Catch e As SqlException
                    ' As in Save, the SQL error goes in Finalise's fifth slot and any other
                    ' exception in its fourth.
                    prResult.Finalise(compositeUsername, startDT, Nothing, Nothing, e, False)
                Catch ex As Exception
                    prResult.Finalise(compositeUsername, startDT, Nothing, ex, Nothing, False)

                Finally
                    ' Related cache is expired in the Finally, whether or not the delete
                    ' succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    ' Unlike Save's, this Finally does no change-log work. It only expires the
                    ' related cache and then closes and disposes the connection.
                    If sqlCon IsNot Nothing Then sqlCon.CloseConn()
                    sqlCon.Dispose()
                End Try

                ' prResult is returned on success and on failure, so callers learn the outcome
                ' from it rather than from an exception.
                Return prResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class
End Namespace
