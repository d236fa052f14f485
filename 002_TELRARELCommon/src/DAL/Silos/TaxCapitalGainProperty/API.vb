' Reads, saves and deletes TaxCapitalGainProperty rows through three stored procedures, opening
' each connection with the credentials given to the constructor. Get first purges expired entries
' from the in-memory CacheItemList. It then reuses the matching entry that expires last, or else
' queries the database, caps the rows at MaxRows and caches the new result. Save and Delete check
' role and row security when a WebUID is given, may build change-log text from the stored row, run
' their procedure, then call the CacheExpiry routine. Each method stamps
' RENNONOR.LastActivityDateTime first and hides the DAL hourglass on every exit, and errors in the
' database step come back through Finalise.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxCapitalGainProperty
    ''' <summary>
    ''' CacheItemList is an instance property, so each API instance keeps its own cache and two
    ''' instances never see each other's cached results.
    ''' </summary>
    Public Class API

#Region " Local Variables "

        ''' <summary>
        ''' Held for the lifetime of the instance and read for every OpenConn call in Get, Save and
        ''' Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Stores the credentials without checking them. A bad or missing value only shows up
        ''' later, as a failed result from the first method that tries to open a connection, because
        ''' that access sits inside each method's inner Try.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Shared by all callers of this instance's Get. Entries are added only after a successful
        ''' fill and removed only by the expiry purge at the start of Get. A BlockingCollection
        ''' built with its default constructor is backed by a ConcurrentQueue, so TryTake removes
        ''' the entry that was added first.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxCapitalGainProperty"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Looks up by CacheItemID, the tick value stamped when an entry was created, not
                ' by TaxCapitalGainPropertyID. It is True only when exactly one entry carries that
                ' ID, so none or two give False. An expired entry that the next Get has not yet
                ' purged still counts.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Functions "

        ''' <summary>
        ''' Returns the rows for one TaxCapitalGainPropertyID, from cache when a live entry matches
        ''' and from usp_GetTaxCapitalGainProperty otherwise, then passes them through ApplyLinq
        ''' with the caller's WebUID. The ID given to the new CacheItem is the key compared against
        ''' cached entries, and a Nothing ID is compared the same way.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxCapitalGainPropertyID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

            ' Starts as an empty item keyed by the requested ID. A cache hit replaces it with the
            ' cached item, which already holds MasterData, so the MasterData test below tells a
            ' hit from a miss.
            Dim result As New CacheItem(TaxCapitalGainPropertyID)
            result.ProcName = "usp_GetTaxCapitalGainProperty"
            result.RootName = "TaxCapitalGainProperty"
            result.RootDisplayName = "TaxCapitalGainProperty"
            ' Stays Nothing when no WebUID is given, so Finalise then receives no user name.
            Dim usernameToFinalise As String = Nothing

            ' Set before any check, so even calls refused by security count as activity.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' With row security on, a call without a WebUID is finalised with only its last
                ' flag set and returned before the cache or the database is touched.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    ' Looks up the caller. If that lookup fails, Get ends with the lookup's
                    ' extended error message, and nothing is read from the cache or the database.
                    Dim DBUser_DALSecurityResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not DBUser_DALSecurityResult.Success Then
                        result.Finalise(usernameToFinalise, Nothing, DBUser_DALSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    ' Expects at least one row whenever the lookup reports Success. Within Get the
                    ' composite user name is only passed to Finalise.
                    usernameToFinalise = DBUser_DALSecurityResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Purges expired entries by cycling once through the collection. The loop bound is
                ' evaluated once at the start, so entries put back during the loop are not taken
                ' again. Example: with three entries, one of them expired, three TryTake calls
                ' remove each in turn, the two live ones are re-added at the back, and the
                ' collection ends with two entries in their original order.
                For n = 1 To Me.CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' An entry whose ExpiryDateTime is not later than now is simply not put back.
                    ' If the collection is already empty, TryTake returns False, AndAlso skips the
                    ' expiry test and nothing is added.
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
                Next

                ' Searches the entry with the latest expiry first, so when several live entries
                ' match the same ID, the one that expires last is returned. Example: entries for
                ' ID 7 expiring at 10:02 and at 10:05 give the 10:05 entry.
                For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(cacheEntry) cacheEntry.ExpiryDateTime)
                    ' A truncated entry is returned only on an ExactMatch of its ID. Otherwise the
                    ' loop moves straight to the next entry without reaching the general test
                    ' below.
                    If item.IsMaxRows = True Then
                        If GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) Then
                            result = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    If GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) Then
                        result = item
                        Exit For
                    End If
                Next

                ' No live cached entry matched, so the query runs. A hit skips this block and goes
                ' straight to the MaxRows handler and ApplyLinq.
                If result.MasterData Is Nothing Then

                    ' The current tick count becomes the entry's ID, which is the value
                    ' CacheExists looks up.
                    result.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row cap are read from the data layer for the
                    ' usp_GetTaxCapitalGainProperty enum value, each time the query is about to
                    ' run.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxCapitalGainProperty)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxCapitalGainProperty)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxCapitalGainProperty)

                    Dim conn As New Connection
                    Dim sqlCommand As SqlCommand
                    Dim sqlAdaptor As New SqlDataAdapter
                    Dim queryStart As Long

                    Dim dtGet As New DataTable

                    ' Taken before the connection opens, so the start tick passed to Finalise
                    ' comes before the connect time.
                    queryStart = DateTime.Now.Ticks

                    ' Records the parameter list on the result. The same SQLParameters property is
                    ' read again when the command is built.
                    result.Parameters = result.SQLParameters

                    Try
                        ' The null-conditional call does nothing when no hourglass handler is
                        ' assigned.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception carrying the connection's
                        ' error text, so the general Catch below reports it through Finalise.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        sqlCommand = New SqlCommand
                        sqlCommand.Connection = conn.Conn
                        sqlCommand.CommandType = CommandType.StoredProcedure
                        ' SqlCommand measures CommandTimeout in seconds.
                        sqlCommand.CommandTimeout = result.QueryTimeout
                        sqlCommand.CommandText = result.ProcName

                        sqlCommand.Parameters.AddRange(result.SQLParameters.ToArray)

                        sqlAdaptor.SelectCommand = sqlCommand

                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads the rows, and EndLoadData turns them back on.
                        dtGet.BeginLoadData()
                        sqlAdaptor.Fill(dtGet)
                        dtGet.EndLoadData()

                        ' Rows beyond MaxRows are cut off and the entry is flagged. Example: with
                        ' MaxRows at 500 and 620 rows returned, the first 500 rows are kept and
                        ' IsMaxRows is set, which later triggers HandleDALIsMaxRows.
                        If dtGet.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dtGet = dtGet.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If

                        ' Cached only after Fill succeeds, so a failed query never leaves an entry
                        ' behind. The object placed in the cache is the same object returned to
                        ' this caller.
                        result.MasterData = dtGet
                        Me.CacheItemList.Add(result)

                        ' Completes the result with the user name and the start tick. Both
                        ' exception arguments are empty on this path.
                        result.Finalise(usernameToFinalise, queryStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        ' SqlException is caught before Exception because it derives from
                        ' Exception. The two exception types go into different Finalise argument
                        ' positions.
                        result.Finalise(usernameToFinalise, queryStart, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        result.Finalise(usernameToFinalise, queryStart, Nothing, ex, Nothing, False)

                    Finally
                        ' Runs on success and on failure. conn was created with New, so it is
                        ' always set here.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()

                        ' The adapter is disposed too. The filled DataTable lives on because the
                        ' result holds it.
                        sqlAdaptor.Dispose()
                    End Try

                    ' A failed query returns here and skips both the MaxRows handler and
                    ' ApplyLinq.
                    If result.Success = False Then Return result

                End If

                ' Runs for fresh and cached truncated results alike, so every hit on a capped
                ' entry notifies the handler again.
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                ' Cache hits and fresh queries both go through ApplyLinq with the caller's WebUID,
                ' which can be Nothing when row security is off.
                Return result.ApplyLinq(WebUID)

            Finally
                ' Runs on every exit, including the early security returns where the hourglass was
                ' never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Inserts when TaxCapitalGainPropertyID is Nothing and updates otherwise, and returns the
        ''' stored ID in ReturnValue. The steps run in this order: build parameters, check security,
        ''' optionally read the old row and build change text, run usp_SaveTaxCapitalGainProperty,
        ''' then expire caches and write the change log. ClientID is used only for the row security
        ''' check.
        ''' </summary>
        Public Function Save(ByVal TaxCapitalGainPropertyID As Integer?, ByVal TaxReturnID As Integer?, ByVal TSJTypeID As Integer?, ByVal PropertyAddressID As Integer?, ByVal PurchaseDate As Date?, ByVal SaleDate As Date?, ByVal SaleExpenseAmt As Decimal?, ByVal SaleExpenseText As String, ByVal EverRentedYNAnswerID As Integer?, ByVal NoOfRentalDays As Integer?, ByVal PrimaryResidenceYNAnswerID As Integer?, ByVal OtherSaleYNAnswerID As Integer?, ByVal HomeExclusionYNAnswerID As Integer?, ByVal CurrencyID As Integer?, ByVal PurchasePrice As Decimal?, ByVal SalePrice As Decimal?, ByVal PropertyImprovementYNAnswerID As Integer?, ByVal SettlementYNAnswerID As Integer?, ByVal SettlementDate As Date?, ByVal SettlementCurrencyID As Integer?, ByVal SettlementAmt As Decimal?, ByVal WebUID As Integer?, ByVal MortgageOriginationDate As Date?, ByVal MortgageLastNegotiatedDate As Date?, Optional ClientID As Integer? = Nothing) As ProcResult

            Dim listOfParams As New List(Of SqlParameter)
            Dim usernameToFinalise As String = Nothing
            ' A supplied ID means an update. It decides whether the old row is read and which
            ' change type is written to the log.
            Dim isUpdate As Boolean = TaxCapitalGainPropertyID.HasValue
            ' Starts from the global setting and is replaced by the user's own flag when a WebUID
            ' is given.
            Dim capturingChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now
            ' The ID parameter is InputOutput so the procedure can hand an ID back. Every other
            ' value is a plain input, and the list order matches the Save argument order.
            Try
                '   Add the parameters
                listOfParams.Add(ParameterHelper.CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.InputOutput, TaxCapitalGainPropertyID))
                listOfParams.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                listOfParams.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                listOfParams.Add(ParameterHelper.CreateParameter("PropertyAddressID", SqlDbType.Int, ParameterDirection.Input, PropertyAddressID))
                listOfParams.Add(ParameterHelper.CreateParameter("PurchaseDate", SqlDbType.Date, ParameterDirection.Input, PurchaseDate))
                listOfParams.Add(ParameterHelper.CreateParameter("SaleDate", SqlDbType.Date, ParameterDirection.Input, SaleDate))
                listOfParams.Add(ParameterHelper.CreateParameter("SaleExpenseAmt", SqlDbType.Decimal, ParameterDirection.Input, SaleExpenseAmt))
                listOfParams.Add(ParameterHelper.CreateParameter("SaleExpenseText", SqlDbType.VarChar, ParameterDirection.Input, SaleExpenseText))
                listOfParams.Add(ParameterHelper.CreateParameter("EverRentedYNAnswerID", SqlDbType.Int, ParameterDirection.Input, EverRentedYNAnswerID))
                listOfParams.Add(ParameterHelper.CreateParameter("NoOfRentalDays", SqlDbType.Int, ParameterDirection.Input, NoOfRentalDays))
                listOfParams.Add(ParameterHelper.CreateParameter("PrimaryResidenceYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PrimaryResidenceYNAnswerID))
                listOfParams.Add(ParameterHelper.CreateParameter("OtherSaleYNAnswerID", SqlDbType.Int, ParameterDirection.Input, OtherSaleYNAnswerID))
                listOfParams.Add(ParameterHelper.CreateParameter("HomeExclusionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, HomeExclusionYNAnswerID))
                listOfParams.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                listOfParams.Add(ParameterHelper.CreateParameter("PurchasePrice", SqlDbType.Decimal, ParameterDirection.Input, PurchasePrice))
                listOfParams.Add(ParameterHelper.CreateParameter("SalePrice", SqlDbType.Decimal, ParameterDirection.Input, SalePrice))
                listOfParams.Add(ParameterHelper.CreateParameter("PropertyImprovementYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PropertyImprovementYNAnswerID))
                listOfParams.Add(ParameterHelper.CreateParameter("SettlementYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SettlementYNAnswerID))
                listOfParams.Add(ParameterHelper.CreateParameter("SettlementDate", SqlDbType.Date, ParameterDirection.Input, SettlementDate))
                listOfParams.Add(ParameterHelper.CreateParameter("SettlementCurrencyID", SqlDbType.Int, ParameterDirection.Input, SettlementCurrencyID))
                listOfParams.Add(ParameterHelper.CreateParameter("SettlementAmt", SqlDbType.Decimal, ParameterDirection.Input, SettlementAmt))
                listOfParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                listOfParams.Add(ParameterHelper.CreateParameter("MortgageOriginationDate", SqlDbType.Date, ParameterDirection.Input, MortgageOriginationDate))
                listOfParams.Add(ParameterHelper.CreateParameter("MortgageLastNegotiatedDate", SqlDbType.Date, ParameterDirection.Input, MortgageLastNegotiatedDate))

                ' Built before the security checks, so even a refused call returns a result that
                ' carries the procedure name, the parameters and the SAVE type.
                Dim result As New ProcResult
                result.ProcName = "usp_SaveTaxCapitalGainProperty"
                result.RootName = "TaxCapitalGainProperty"
                result.Parameters = listOfParams
                result.ProcType = DAL.Constants.Enums.ProcType.SAVE

                ' Same row-security gate as Get. Without a WebUID nothing is checked, logged or
                ' written, and the result is finalised with only its last flag set.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                ' Three lookups must all pass in order: the user record, full-access rights for
                ' the user's role, then row rights for ClientID. Any failure or empty answer ends
                ' Save before the hourglass shows or anything is written.
                If WebUID.HasValue Then

                    '   Check role and row level security 
                    Dim DBUser_DALSecurityResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not DBUser_DALSecurityResult.Success Then
                        result.Finalise(usernameToFinalise, Nothing, DBUser_DALSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    ' Expects a row whenever the user lookup succeeded. The same row also supplies
                    ' the change-log flag and the role ID used next.
                    usernameToFinalise = DBUser_DALSecurityResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The per-user flag replaces the RENNONOR.HasChangeLog default whenever a WebUID
                    ' is supplied.
                    capturingChangeLog = DBUser_DALSecurityResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Asks for full access with the fixed value 561 and the user's role ID. A
                    ' lookup that succeeds but returns no rows is treated as no permission.
                    DBUser_DALSecurityResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, DBUser_DALSecurityResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not DBUser_DALSecurityResult.Success Then
                        result.Finalise(usernameToFinalise, Nothing, DBUser_DALSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(DBUser_DALSecurityResult.Data) Then
                        result.Finalise(usernameToFinalise, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                    ' ClientID is passed exactly as given and may be Nothing when the optional
                    ' argument is left out.
                    DBUser_DALSecurityResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not DBUser_DALSecurityResult.Success Then
                        result.Finalise(usernameToFinalise, Nothing, DBUser_DALSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    ' An empty row-security answer refuses the save with its own message, separate
                    ' from the role refusal above.
                    If GeneralHelpers.IsEmpty(DBUser_DALSecurityResult.Data) Then
                        result.Finalise(usernameToFinalise, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                End If

                ' Shown only once all checks have passed. The outer Finally hides it on every
                ' path.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The first constructor flag carries isUpdate. Delete builds its helper with only
                ' the second flag set.
                Dim changeLog As New ChangeLogHelper(isUpdate, False, False)
                Dim currentData_ As CacheItem = Nothing

                ' Every old value starts as Nothing. On an insert, or when the stored row is
                ' missing, each new value is therefore compared against Nothing.
                Dim OldTaxCapitalGainPropertyID As Integer? = Nothing
                Dim OldTaxReturnID As Integer? = Nothing
                Dim OldTSJTypeID As Integer? = Nothing
                Dim OldPropertyAddressID As Integer? = Nothing
                Dim OldPurchaseDate As Date? = Nothing
                Dim OldSaleDate As Date? = Nothing
                Dim OldSaleExpenseAmt As Decimal? = Nothing
                Dim OldSaleExpenseText As String = Nothing
                Dim OldEverRentedYNAnswerID As Integer? = Nothing
                Dim OldNoOfRentalDays As Integer? = Nothing
                Dim OldPrimaryResidenceYNAnswerID As Integer? = Nothing
                Dim OldOtherSaleYNAnswerID As Integer? = Nothing
                Dim OldHomeExclusionYNAnswerID As Integer? = Nothing
                Dim OldCurrencyID As Integer? = Nothing
                Dim OldPurchasePrice As Decimal? = Nothing
                Dim OldSalePrice As Decimal? = Nothing
                Dim OldPropertyImprovementYNAnswerID As Integer? = Nothing
                Dim OldSettlementYNAnswerID As Integer? = Nothing
                Dim OldSettlementDate As Date? = Nothing
                Dim OldSettlementCurrencyID As Integer? = Nothing
                Dim OldSettlementAmt As Decimal? = Nothing
                Dim OldMortgageOriginationDate As Date? = Nothing
                Dim OldMortgageLastNegotiatedDate As Date? = Nothing

                ' When capture is off, no old row is read and no display lookups run, so the save
                ' costs only the security checks and the procedure call.
                If capturingChangeLog Then

                    '   Get the current data for comparison
                    If isUpdate Then
                        ' Reads the stored row through RENNONOR.DataLayer with the same WebUID as
                        ' the save.
                        currentData_ = RENNONOR.DataLayer.TaxCapitalGainProperty.Get(TaxCapitalGainPropertyID, WebUID)
                        ' If the old row cannot be read, the save is abandoned before anything is
                        ' written, and the result is finalised without a user name.
                        If Not currentData_.Success Then
                            result.Finalise(Nothing, Nothing, currentData_.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If

                        ' A successful read that returns no rows leaves every old value as
                        ' Nothing.
                        If GeneralHelpers.IsNotEmpty(currentData_.Data) Then
                            OldTaxCapitalGainPropertyID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.TaxCapitalGainPropertyID)
                            OldTaxReturnID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.TaxReturnID)
                            OldTSJTypeID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.TSJTypeID)
                            OldPropertyAddressID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.PropertyAddressID)
                            OldPurchaseDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.PurchaseDate)
                            OldSaleDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.SaleDate)
                            OldSaleExpenseAmt = currentData_.Data.Rows(0).Field(Of Decimal?)(Silos.TaxCapitalGainProperty.Fields.SaleExpenseAmt)
                            OldSaleExpenseText = currentData_.Data.Rows(0).Field(Of String)(Silos.TaxCapitalGainProperty.Fields.SaleExpenseText)
                            OldEverRentedYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.EverRentedYNAnswerID)
                            OldNoOfRentalDays = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.NoOfRentalDays)
                            OldPrimaryResidenceYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.PrimaryResidenceYNAnswerID)
                            OldOtherSaleYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.OtherSaleYNAnswerID)
                            OldHomeExclusionYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.HomeExclusionYNAnswerID)
                            OldCurrencyID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.CurrencyID)
                            OldPurchasePrice = currentData_.Data.Rows(0).Field(Of Decimal?)(Silos.TaxCapitalGainProperty.Fields.PurchasePrice)
                            OldSalePrice = currentData_.Data.Rows(0).Field(Of Decimal?)(Silos.TaxCapitalGainProperty.Fields.SalePrice)
                            OldPropertyImprovementYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.PropertyImprovementYNAnswerID)
                            OldSettlementYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.SettlementYNAnswerID)
                            OldSettlementDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.SettlementDate)
                            OldSettlementCurrencyID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.SettlementCurrencyID)
                            OldSettlementAmt = currentData_.Data.Rows(0).Field(Of Decimal?)(Silos.TaxCapitalGainProperty.Fields.SettlementAmt)
                            OldMortgageOriginationDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.MortgageOriginationDate)
                            OldMortgageLastNegotiatedDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.MortgageLastNegotiatedDate)
                        End If
                    End If

                    ' Each Compare call passes a label, the new value, the old value, display
                    ' texts for new and old, and a last flag that is True only for the Date?
                    ' fields.
                    changeLog.Compare(Of Integer?)("TaxCapitalGainPropertyID", TaxCapitalGainPropertyID, OldTaxCapitalGainPropertyID, Nothing, Nothing, False)
                    changeLog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, OldTaxReturnID, Nothing, Nothing, False)
                    ' ID fields get readable text by looking up each non-null ID. SafeRows with ?.
                    ' yields Nothing when a lookup finds no row, so a dangling ID is logged
                    ' without text.
                    changeLog.Compare(Of Integer?)("Taxpayer/Spouse/Joint", TSJTypeID, OldTSJTypeID, If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTypeName), Nothing), If(OldTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(OldTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTypeName), Nothing), False)
                    ' The address text is the FullAddress field of the Address record.
                    changeLog.Compare(Of Integer?)("Property Address", PropertyAddressID, OldPropertyAddressID, If(PropertyAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(PropertyAddressID, WebUID).Data, 0)?.Field(Of String)(Silos.Address.Fields.FullAddress), Nothing), If(OldPropertyAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(OldPropertyAddressID, WebUID).Data, 0)?.Field(Of String)(Silos.Address.Fields.FullAddress), Nothing), False)
                    changeLog.Compare(Of Date?)("Purchase Date", PurchaseDate, OldPurchaseDate, Nothing, Nothing, True)
                    changeLog.Compare(Of Date?)("Sale Date", SaleDate, OldSaleDate, Nothing, Nothing, True)
                    changeLog.Compare(Of Decimal?)("Selling Expenses Amount", SaleExpenseAmt, OldSaleExpenseAmt, Nothing, Nothing, False)
                    changeLog.Compare(Of String)("Selling Expenses Description", SaleExpenseText, OldSaleExpenseText, Nothing, Nothing, False)
                    ' Yes/no answer IDs are turned into their YNANSWERNAME text, once for the new
                    ' value and once for the old.
                    changeLog.Compare(Of Integer?)("Ever Rented?", EverRentedYNAnswerID, OldEverRentedYNAnswerID, If(EverRentedYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, EverRentedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldEverRentedYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldEverRentedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLog.Compare(Of Integer?)("Rental Period Duration (Days)", NoOfRentalDays, OldNoOfRentalDays, Nothing, Nothing, False)
                    changeLog.Compare(Of Integer?)("Primary Residence?", PrimaryResidenceYNAnswerID, OldPrimaryResidenceYNAnswerID, If(PrimaryResidenceYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, PrimaryResidenceYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldPrimaryResidenceYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldPrimaryResidenceYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLog.Compare(Of Integer?)("Other Home Sold?", OtherSaleYNAnswerID, OldOtherSaleYNAnswerID, If(OtherSaleYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OtherSaleYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldOtherSaleYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldOtherSaleYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLog.Compare(Of Integer?)("Home Exclusion?", HomeExclusionYNAnswerID, OldHomeExclusionYNAnswerID, If(HomeExclusionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, HomeExclusionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldHomeExclusionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldHomeExclusionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    ' Currencies are shown by CurrencyCode. Example: CurrencyID 3 both before and
                    ' after still makes two Currency.Get calls, one per side, because the lookups
                    ' run whether or not the values differ.
                    changeLog.Compare(Of Integer?)("Currency", CurrencyID, OldCurrencyID, If(CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode), Nothing), If(OldCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(OldCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode), Nothing), False)
                    changeLog.Compare(Of Decimal?)("Purchase Price", PurchasePrice, OldPurchasePrice, Nothing, Nothing, False)
                    changeLog.Compare(Of Decimal?)("Sale Price", SalePrice, OldSalePrice, Nothing, Nothing, False)
                    changeLog.Compare(Of Integer?)("Property Improvement?", PropertyImprovementYNAnswerID, OldPropertyImprovementYNAnswerID, If(PropertyImprovementYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, PropertyImprovementYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldPropertyImprovementYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldPropertyImprovementYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLog.Compare(Of Integer?)("Mortgage Settlement?", SettlementYNAnswerID, OldSettlementYNAnswerID, If(SettlementYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SettlementYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldSettlementYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldSettlementYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLog.Compare(Of Date?)("Settlement Date", SettlementDate, OldSettlementDate, Nothing, Nothing, True)
                    changeLog.Compare(Of Integer?)("Settlement Currency", SettlementCurrencyID, OldSettlementCurrencyID, If(SettlementCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(SettlementCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode), Nothing), If(OldSettlementCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(OldSettlementCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode), Nothing), False)
                    changeLog.Compare(Of Decimal?)("Settlement Amt", SettlementAmt, OldSettlementAmt, Nothing, Nothing, False)
                    changeLog.Compare(Of Date?)("Mortgage Origination Date", MortgageOriginationDate, OldMortgageOriginationDate, Nothing, Nothing, True)
                    changeLog.Compare(Of Date?)("Last Negotiated Date", MortgageLastNegotiatedDate, OldMortgageLastNegotiatedDate, Nothing, Nothing, True)
                End If

                ' Opened only after the checks and the change-text building, so no connection is
                ' held during those lookups.
                Dim conn As New Connection
                Dim sqlCommand As SqlCommand
                Dim queryStart As Long

                ' Taken before the connection opens, so the start tick passed to Finalise comes
                ' before the connect time.
                queryStart = DateTime.Now.Ticks

                Try
                    ' A failed open becomes an exception carrying the connection's error text and
                    ' is finalised by the general Catch.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlCommand = New SqlCommand
                    sqlCommand.Connection = conn.Conn
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    ' The timeout is read for the save procedure's enum value rather than stored
                    ' on the result.
                    sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxCapitalGainProperty)
                    sqlCommand.CommandText = result.ProcName

                    sqlCommand.Parameters.AddRange(listOfParams.ToArray)

                    ' Any rows the procedure returns are ignored. Success depends only on no
                    ' exception being raised and on an ID coming back.
                    sqlCommand.ExecuteNonQuery()

                    '   Did we get a value for the ID field
                    If sqlCommand.Parameters("@TaxCapitalGainPropertyID").Value Is DBNull.Value Then
                        ' An ID that comes back as DBNull counts as a failure. The exception is
                        ' caught below and finalised like any other error.
                        Throw New Exception("No value was returned for TaxCapitalGainPropertyID")
                    Else
                        ' ReturnValue holds whatever ID the procedure left in the InputOutput
                        ' parameter. The change-log step below reads the row back with this value.
                        result.ReturnValue = DirectCast(sqlCommand.Parameters("@TaxCapitalGainPropertyID").Value, Integer?)
                    End If

                    ' The save is recorded with DBWebCacheExpiry, keyed by the save procedure's
                    ' enum value, only when RENNONOR.IsWeb is False.
                    If RENNONOR.IsWeb = False Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxCapitalGainProperty)
                    End If

                    ' Reached only if the command ran and an ID came back.
                    result.Finalise(usernameToFinalise, queryStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException must come before Exception, from which it derives. Each type
                    ' goes into its own Finalise argument.
                    result.Finalise(usernameToFinalise, queryStart, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    result.Finalise(usernameToFinalise, queryStart, Nothing, ex, Nothing, False)

                Finally
                    ' Runs whether the save succeeded or failed, and always before the change log
                    ' is written.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' Writes the log only when capture is on, the save succeeded and Compare found
                    ' at least one difference. Finalise has already run by this point in Finally,
                    ' so result.Success reflects the outcome.
                    If capturingChangeLog AndAlso result.Success AndAlso changeLog.HasChanges Then
                        ' Re-reads the saved row by ReturnValue to get its TaxReturnID as the
                        ' parent and its full name for the log entry.
                        Dim TaxCapitalGainPropertyResult As CacheItem = RENNONOR.DataLayer.TaxCapitalGainProperty.Get(result.ReturnValue, WebUID)
                        Dim ParentID As Integer? = GeneralHelpers.SafeRows(TaxCapitalGainPropertyResult.Data, 0)?.Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.TaxReturnID)
                        Dim ParentFullName As String = Nothing
                        ' No parent name is looked up when the saved row or its TaxReturnID is
                        ' missing.
                        If ParentID IsNot Nothing Then
                            ParentFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(ParentID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TaxReturnFullName)
                        End If

                        ' Passes 2 as the change type for an update and 1 for an insert. The
                        ' record ID logged is the returned ID, not the argument.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate = True, 2, 1), changeLog.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(TaxCapitalGainPropertyResult.Data, 0)?.Field(Of String)(Silos.TaxCapitalGainProperty.Fields.TaxCapitalGainPropertyFullName), ParentID, ParentFullName, Enums.DBChangeLogKey.TaxCapitalGainProperty, WebUID, Nothing, Nothing)
                    End If
                    ' Closed only after the change-log work, so the connection stays open while
                    ' those extra lookups run.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                ' Returned whether the save succeeded or failed, so callers must check Success.
                Return result

            Finally
                ' Hides the hourglass on every exit, including the early security returns where it
                ' was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one row through usp_DeleteTaxCapitalGainProperty after the same security checks
        ''' as Save, sending only the ID and the WebUID. When capture is on, the row is read first,
        ''' so the log can record each old value against Nothing together with the parent tax
        ''' return. ClientID only feeds the row security check.
        ''' </summary>
        Public Function Delete(ByVal TaxCapitalGainPropertyID As Integer?, Optional ByVal WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult

            Dim listOfParams As New List(Of SqlParameter)
            Dim usernameToFinalise As String = Nothing
            ' Global default, replaced by the user's own flag when a WebUID is given.
            Dim capturingChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                '   Add the parameters
                listOfParams.Add(ParameterHelper.CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyID))
                listOfParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                ' Built before the checks, so a refused call still returns a result carrying the
                ' DELETE type and the parameters.
                Dim result As New ProcResult
                result.ProcName = "usp_DeleteTaxCapitalGainProperty"
                result.RootName = "TaxCapitalGainProperty"
                result.Parameters = listOfParams
                result.ProcType = DAL.Constants.Enums.ProcType.DELETE

                ' Without a WebUID under row security, nothing is checked, read or deleted.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If


                ' Same three checks as Save, including the fixed value 561 for the role check. Any
                ' failure returns before the hourglass is shown.
                If WebUID.HasValue Then

                    '   Check role and row level security 
                    Dim DBUser_DALSecurityResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not DBUser_DALSecurityResult.Success Then
                        result.Finalise(usernameToFinalise, Nothing, DBUser_DALSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    usernameToFinalise = DBUser_DALSecurityResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The per-user flag replaces the RENNONOR.HasChangeLog default whenever a WebUID
                    ' is supplied.
                    capturingChangeLog = DBUser_DALSecurityResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    DBUser_DALSecurityResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, DBUser_DALSecurityResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not DBUser_DALSecurityResult.Success Then
                        result.Finalise(usernameToFinalise, Nothing, DBUser_DALSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(DBUser_DALSecurityResult.Data) Then
                        result.Finalise(usernameToFinalise, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                    DBUser_DALSecurityResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not DBUser_DALSecurityResult.Success Then
                        result.Finalise(usernameToFinalise, Nothing, DBUser_DALSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    If GeneralHelpers.IsEmpty(DBUser_DALSecurityResult.Data) Then
                        result.Finalise(usernameToFinalise, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                End If

                ' Shown only after all checks pass. The outer Finally hides it.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Only the second constructor flag is set here, whereas Save passes isUpdate as
                ' the first.
                Dim changeLog As New ChangeLogHelper(False, True, False)
                Dim currentData_ As CacheItem = Nothing
                ' Filled before the delete runs, so the log entry can name the parent tax return.
                Dim ParentID As Integer? = Nothing
                Dim ParentFullName As String = Nothing

                Dim OldTaxCapitalGainPropertyID As Integer? = Nothing
                Dim OldTaxReturnID As Integer? = Nothing
                Dim OldTSJTypeID As Integer? = Nothing
                Dim OldPropertyAddressID As Integer? = Nothing
                Dim OldPurchaseDate As Date? = Nothing
                Dim OldSaleDate As Date? = Nothing
                Dim OldSaleExpenseAmt As Decimal? = Nothing
                Dim OldSaleExpenseText As String = Nothing
                Dim OldEverRentedYNAnswerID As Integer? = Nothing
                Dim OldNoOfRentalDays As Integer? = Nothing
                Dim OldPrimaryResidenceYNAnswerID As Integer? = Nothing
                Dim OldOtherSaleYNAnswerID As Integer? = Nothing
                Dim OldHomeExclusionYNAnswerID As Integer? = Nothing
                Dim OldCurrencyID As Integer? = Nothing
                Dim OldPurchasePrice As Decimal? = Nothing
                Dim OldSalePrice As Decimal? = Nothing
                Dim OldPropertyImprovementYNAnswerID As Integer? = Nothing
                Dim OldSettlementYNAnswerID As Integer? = Nothing
                Dim OldSettlementDate As Date? = Nothing
                Dim OldSettlementCurrencyID As Integer? = Nothing
                Dim OldSettlementAmt As Decimal? = Nothing
                Dim OldMortgageOriginationDate As Date? = Nothing
                Dim OldMortgageLastNegotiatedDate As Date? = Nothing

                ' Unlike Save, the old row is read whenever capture is on, with no insert or
                ' update distinction.
                If capturingChangeLog Then

                    '   Get the current data for comparison
                    currentData_ = RENNONOR.DataLayer.TaxCapitalGainProperty.Get(TaxCapitalGainPropertyID, WebUID)
                    ' A failed read abandons the delete before any command is executed.
                    If Not currentData_.Success Then
                        result.Finalise(Nothing, Nothing, currentData_.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    ' SafeRows with ?. leaves ParentID as Nothing when the row is not found, and
                    ' then no parent name is looked up.
                    ParentID = GeneralHelpers.SafeRows(currentData_.Data, 0)?.Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.TaxReturnID)
                    If ParentID IsNot Nothing Then
                        ParentFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(ParentID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TaxReturnFullName)
                    End If

                    ' With no stored row nothing is compared, and the log write after the delete
                    ' is skipped too.
                    If GeneralHelpers.IsNotEmpty(currentData_.Data) Then
                        OldTaxCapitalGainPropertyID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.TaxCapitalGainPropertyID)
                        OldTaxReturnID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.TaxReturnID)
                        OldTSJTypeID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.TSJTypeID)
                        OldPropertyAddressID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.PropertyAddressID)
                        OldPurchaseDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.PurchaseDate)
                        OldSaleDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.SaleDate)
                        OldSaleExpenseAmt = currentData_.Data.Rows(0).Field(Of Decimal?)(Silos.TaxCapitalGainProperty.Fields.SaleExpenseAmt)
                        OldSaleExpenseText = currentData_.Data.Rows(0).Field(Of String)(Silos.TaxCapitalGainProperty.Fields.SaleExpenseText)
                        OldEverRentedYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.EverRentedYNAnswerID)
                        OldNoOfRentalDays = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.NoOfRentalDays)
                        OldPrimaryResidenceYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.PrimaryResidenceYNAnswerID)
                        OldOtherSaleYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.OtherSaleYNAnswerID)
                        OldHomeExclusionYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.HomeExclusionYNAnswerID)
                        OldCurrencyID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.CurrencyID)
                        OldPurchasePrice = currentData_.Data.Rows(0).Field(Of Decimal?)(Silos.TaxCapitalGainProperty.Fields.PurchasePrice)
                        OldSalePrice = currentData_.Data.Rows(0).Field(Of Decimal?)(Silos.TaxCapitalGainProperty.Fields.SalePrice)
                        OldPropertyImprovementYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.PropertyImprovementYNAnswerID)
                        OldSettlementYNAnswerID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.SettlementYNAnswerID)
                        OldSettlementDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.SettlementDate)
                        OldSettlementCurrencyID = currentData_.Data.Rows(0).Field(Of Integer?)(Silos.TaxCapitalGainProperty.Fields.SettlementCurrencyID)
                        OldSettlementAmt = currentData_.Data.Rows(0).Field(Of Decimal?)(Silos.TaxCapitalGainProperty.Fields.SettlementAmt)
                        OldMortgageOriginationDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.MortgageOriginationDate)
                        OldMortgageLastNegotiatedDate = currentData_.Data.Rows(0).Field(Of Date?)(Silos.TaxCapitalGainProperty.Fields.MortgageLastNegotiatedDate)

                        ' Each field is compared with Nothing as the new value and only the old
                        ' display text filled in, so the log text lists what the row held before
                        ' deletion.
                        changeLog.Compare(Of Integer?)("TaxCapitalGainPropertyID", Nothing, OldTaxCapitalGainPropertyID, Nothing, Nothing, False)
                        changeLog.Compare(Of Integer?)("TaxReturnID", Nothing, OldTaxReturnID, Nothing, Nothing, False)
                        changeLog.Compare(Of Integer?)("Taxpayer/Spouse/Joint", Nothing, OldTSJTypeID, Nothing, If(OldTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(OldTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTypeName), Nothing), False)
                        changeLog.Compare(Of Integer?)("Property Address", Nothing, OldPropertyAddressID, Nothing, If(OldPropertyAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(OldPropertyAddressID, WebUID).Data, 0)?.Field(Of String)(Silos.Address.Fields.FullAddress), Nothing), False)
                        changeLog.Compare(Of Date?)("Purchase Date", Nothing, OldPurchaseDate, Nothing, Nothing, True)
                        changeLog.Compare(Of Date?)("Sale Date", Nothing, OldSaleDate, Nothing, Nothing, True)
                        changeLog.Compare(Of Decimal?)("Selling Expenses Amount", Nothing, OldSaleExpenseAmt, Nothing, Nothing, False)
                        changeLog.Compare(Of String)("Selling Expenses Description", Nothing, OldSaleExpenseText, Nothing, Nothing, False)
                        changeLog.Compare(Of Integer?)("Ever Rented?", Nothing, OldEverRentedYNAnswerID, Nothing, If(OldEverRentedYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldEverRentedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        changeLog.Compare(Of Integer?)("Rental Period Duration (Days)", Nothing, OldNoOfRentalDays, Nothing, Nothing, False)
                        changeLog.Compare(Of Integer?)("Primary Residence?", Nothing, OldPrimaryResidenceYNAnswerID, Nothing, If(OldPrimaryResidenceYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldPrimaryResidenceYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        changeLog.Compare(Of Integer?)("Other Home Sold?", Nothing, OldOtherSaleYNAnswerID, Nothing, If(OldOtherSaleYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldOtherSaleYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        changeLog.Compare(Of Integer?)("Home Exclusion?", Nothing, OldHomeExclusionYNAnswerID, Nothing, If(OldHomeExclusionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldHomeExclusionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        changeLog.Compare(Of Integer?)("Currency", Nothing, OldCurrencyID, Nothing, If(OldCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(OldCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode), Nothing), False)
                        changeLog.Compare(Of Decimal?)("Purchase Price", Nothing, OldPurchasePrice, Nothing, Nothing, False)
                        changeLog.Compare(Of Decimal?)("Sale Price", Nothing, OldSalePrice, Nothing, Nothing, False)
                        changeLog.Compare(Of Integer?)("Property Improvement?", Nothing, OldPropertyImprovementYNAnswerID, Nothing, If(OldPropertyImprovementYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldPropertyImprovementYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        changeLog.Compare(Of Integer?)("Mortgage Settlement?", Nothing, OldSettlementYNAnswerID, Nothing, If(OldSettlementYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldSettlementYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        changeLog.Compare(Of Date?)("Settlement Date", Nothing, OldSettlementDate, Nothing, Nothing, True)
                        changeLog.Compare(Of Integer?)("Settlement Currency", Nothing, OldSettlementCurrencyID, Nothing, If(OldSettlementCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(OldSettlementCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode), Nothing), False)
                        changeLog.Compare(Of Decimal?)("Settlement Amt", Nothing, OldSettlementAmt, Nothing, Nothing, False)
                        changeLog.Compare(Of Date?)("Mortgage Origination Date", Nothing, OldMortgageOriginationDate, Nothing, Nothing, True)
                        changeLog.Compare(Of Date?)("Last Negotiated Date", Nothing, OldMortgageLastNegotiatedDate, Nothing, Nothing, True)
                    End If
                End If

                ' Opened only after the checks and the change-text building.
                Dim conn As New Connection
                Dim queryStart As Long

                ' Start tick taken before the open, so it comes before the connect time.
                queryStart = DateTime.Now.Ticks

                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    Dim sqlCommand As New SqlCommand
                    sqlCommand.Connection = conn.Conn
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    ' The timeout is read for the delete procedure's enum value.
                    sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxCapitalGainProperty)
                    sqlCommand.CommandText = result.ProcName

                    sqlCommand.Parameters.AddRange(listOfParams.ToArray)

                    ' Success depends only on no exception being raised, because the affected-row
                    ' count is not read.
                    sqlCommand.ExecuteNonQuery()

                    ' The delete is recorded with DBWebCacheExpiry only when RENNONOR.IsWeb is
                    ' False.
                    If RENNONOR.IsWeb = False Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxCapitalGainProperty)
                    End If

                    ' AndAlso stops before currentData_ is touched when capture is off, because
                    ' currentData_ is only assigned on the capture path. The log is written inside
                    ' the Try after the delete has run, so an error while logging is finalised as
                    ' a failed result.
                    If capturingChangeLog AndAlso GeneralHelpers.IsNotEmpty(currentData_.Data) Then
                        ' The record ID logged is the one read from the stored row, and the change
                        ' type is the D value of ChangeLogType.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, changeLog.ChangeText, OldTaxCapitalGainPropertyID, currentData_.Data.Rows(0).Field(Of String)(Silos.TaxCapitalGainProperty.Fields.TaxCapitalGainPropertyFullName), ParentID, ParentFullName, Enums.DBChangeLogKey.TaxCapitalGainProperty, WebUID, Nothing, Nothing)
                    End If

                    ' Finalised after the change log, so a logging error skips this line and goes
                    ' to the Catch blocks.
                    result.Finalise(usernameToFinalise, queryStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException comes before Exception because it derives from Exception.
                    result.Finalise(usernameToFinalise, queryStart, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    result.Finalise(usernameToFinalise, queryStart, Nothing, ex, Nothing, False)

                Finally
                    ' Runs on success and on failure, and always before the connection is closed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                ' Errors inside the database step are not rethrown, so callers must check Success.
                Return result

            Finally
                ' Hides the hourglass on every exit, including the early returns made before it
                ' was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class
End Namespace
