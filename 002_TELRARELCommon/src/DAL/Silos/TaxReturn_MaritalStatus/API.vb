' Reads and saves the marital-status record of a tax return through two stored procedures, with a
' per-instance result cache on the read side and security checks plus change logging on the write
' side. Get resolves the calling user when a WebUID is given, drops expired entries from
' CacheItemList, then reuses a cached item whose TaxReturnID matches exactly or runs
' usp_GetTaxReturn_MaritalStatus, trims the rows to MaxRows and caches the item. Save checks the
' user, role security and row security, and when change logging is on it loads the current row and
' builds a field-by-field change text. It then runs usp_SaveTaxReturn_MaritalStatus, reads the
' TaxReturnID output back, expires related caches and writes a change-log entry. Both methods
' share RENNONOR state (LastActivityDateTime, IsRowSecurity, the DataLayer and the hourglass
' callbacks), and each hides the hourglass in an outer Finally once its outer Try has been
' entered.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxReturn

Namespace DAL.Silos.TaxReturn_MaritalStatus
    ''' <summary>
    ''' Each instance owns its own cache list and credentials, so cached reads are shared only by
    ''' callers that use the same instance.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Server, database, user name and password for every connection that Get and Save open; a
        ''' Nothing here would surface as an exception inside the inner Try blocks and end up in
        ''' Finalise.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Thread-safe holder of cached Get results; an item is added only after its MasterData has
        ''' been filled, so entries found here carry data.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxReturn_MaritalStatus"

        ''' <summary>
        ''' True only when exactly one cached entry has this CacheItemID; zero matches or duplicates
        ''' both give False. Ids are tick counts taken from DateTime.Now when an item is first
        ''' queried.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(x) x.CacheItemID = id).Count = 1
            End Get
        End Property


        ''' <summary>
        ''' Only stores the credentials; no connection is opened until Get or Save needs one.
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        'GET

        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' Starts as a fresh item for this TaxReturnID; it is swapped for a cached item when
            ' the lookup below finds a match, otherwise it is filled from the database and cached.
            Dim item As New CacheItem(TaxReturnID)

            ' Procedure and root names travel with the item, so the query below and any later
            ' Finalise or caller can identify the source.
            item.ProcName = "usp_GetTaxReturn_MaritalStatus"
            item.RootName = "TaxReturn_MaritalStatus"
            item.RootDisplayName = "TDO"

            Dim compositeUser As String = Nothing

            ' Activity time is stamped before any check, so even a refused or failed read counts
            ' as activity.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Under row security a read without a user cannot be scoped, so it returns at once
                ' without touching cache or database; the final True passed to Finalise marks this
                ' case apart from the error paths.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return item
                End If

                If WebUID.HasValue Then
                    ' Looks up the caller so its composite user name can be passed to Finalise on
                    ' every later path; a failed lookup copies its ExtendedErrorMessage into the
                    ' item and stops.
                    Dim result = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not result.Success Then
                        item.Finalise(compositeUser, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return item
                    End If
                    ' Assumes a successful lookup returns at least one row; an empty table would
                    ' make Rows(0) throw out of Get, because the outer Try has only a Finally.
                    compositeUser = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'clear the expired cache entries of this cache type
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Count is read once when the loop starts, and the default BlockingCollection
                    ' backing store is a queue, so each existing entry is taken from the front
                    ' once and re-added at the back only if it has not expired. Example: three
                    ' entries, one expired, give three take/add cycles and leave two.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Latest expiry first, so when several entries match, the one with the latest
                ' ExpiryDateTime is reused; the first match ends the search.
                For Each ci As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    If ci.IsMaxRows Then
                        'If maxrows reached, only use the prior cache if the WHERE conditions are identical
                        If GeneralHelpers.ExactMatch(ci.TaxReturnID, TaxReturnID) Then
                            item = ci
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(ci.TaxReturnID, TaxReturnID) Then
                            item = ci
                            Exit For
                        End If
                    End If
                Next

                ' A cached match already holds MasterData, so only a fresh item reaches the
                ' database here.
                If item.MasterData Is Nothing Then
                    ' The tick count becomes the id that CacheExists looks up.
                    item.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row cap are read per procedure from the data
                    ' layer's settings for usp_GetTaxReturn_MaritalStatus.
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_MaritalStatus)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_MaritalStatus)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_MaritalStatus)
                    Dim conn As New Connection
                    Dim sqlComm As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dataTable As New DataTable
                    ' Start time in ticks is handed to Finalise on both the success and the error
                    ' paths.
                    Dim start As Long = DateTime.Now.Ticks

                    ' Keeps a copy of the parameter list on the item alongside the SqlParameters
                    ' that are added to the command below.
                    item.Parameters = item.SQLParameters

                    Try
                        ' The hourglass is shown only when a database trip is needed; the outer
                        ' Finally hides it on every path once the outer Try is entered, cache hits
                        ' included.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception carrying ConnectionError, so
                        ' it is handled by the general Catch below and recorded through Finalise
                        ' instead of escaping.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else
                            sqlComm = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                            sqlComm.Parameters.AddRange(item.SQLParameters.ToArray)
                            da.SelectCommand = sqlComm
                            ' BeginLoadData and EndLoadData suspend notifications, index upkeep
                            ' and constraints while Fill loads the rows, then restore them.
                            dataTable.BeginLoadData()
                            da.Fill(dataTable)
                            dataTable.EndLoadData()
                            Dim rowCount As Integer = dataTable.Rows.Count
                            ' Rows beyond the cap are dropped and the item is flagged. Example:
                            ' MaxRows 500 and 620 rows returned keeps the first 500 with IsMaxRows
                            ' True. With a cap of 0 and any rows, Take yields nothing and
                            ' CopyToDataTable throws, which the general Catch records.
                            If rowCount > item.MaxRows Then
                                item.IsMaxRows = True
                                dataTable = dataTable.AsEnumerable.Take(CType(item.MaxRows, Integer)).CopyToDataTable
                            End If
                            ' Data is attached before the item goes into the cache, which keeps
                            ' the rule that cached entries hold MasterData.
                            item.MasterData = dataTable
                            CacheItemList.Add(item)
                            ' Finalise with the start ticks and no error values is the success
                            ' path; the two Catch blocks below pass SqlExceptions and other
                            ' exceptions in separate argument positions.
                            item.Finalise(compositeUser, start, Nothing, Nothing, Nothing, False)
                        End If

                    Catch sqlExc As SqlException
                        item.Finalise(compositeUser, start, Nothing, Nothing, sqlExc, False)
                    Catch exc As Exception
                        item.Finalise(compositeUser, start, Nothing, exc, Nothing, False)
                    Finally
                        ' Close then Dispose run whether the query succeeded or threw, and the
                        ' adapter is disposed with them.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed item goes back as is, with no max-rows callback and no ApplyLinq;
                    ' if the failure happened before the Add above, it was never cached.
                    If Not item.Success Then
                        Return item
                    End If

                End If

                ' The max-rows handler fires for cached and fresh results alike, so a reused
                ' truncated item raises it again on each Get.
                If item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                ' The caller receives what ApplyLinq returns for this WebUID, on both the
                ' cache-hit and fresh-query paths.
                Return item.ApplyLinq(WebUID)

            Finally
                ' Runs on every exit from the outer Try, including the early returns for row
                ' security and user lookup failure.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


        'SAVE

        Public Function Save(
            TaxReturnID As Integer?,
            MaritalStatusID As Integer?,
            MaritalStatusText As String,
            SpouseFirstName As String,
            SpouseMiddleName As String,
            SpouseLastName As String,
            SpouseAmericanOrGreenCardYNAnswerID As Integer?,
            SpouseNationalityTypeID As Integer?,
            SpouseNationalityCountry1ID As Integer?,
            SpouseNationalityCountry2ID As Integer?,
            SpouseNationalityCountry3ID As Integer?,
            SpouseGreenCardYNAnswerID As Integer?,
            SpouseLivedUSYNAnswerID As Integer?,
            SpouseLivedUSStartDate As Date?,
            SpouseLivedUSEndDate As Date?,
            SpouseVisaTypeID As Integer?,
            SpouseVisaTypeText As String,
            SpouseBirthDate As Date?,
            CompositeSpouseSocialSecurityNo As String,
            SpouseOccupation As String,
            SpouseEmailAddress As String,
            InclSpouseYNAnswerID As Integer?,
            SpouseDeductionID As Integer?,
            SpouseForeignIncomeYNAnswerID As Integer?,
            WebUID As Integer?,
            SpouseLivedWithEndDate As Date?,
            SpouseLivedWithID As Integer?,
            SpouseLivedWithStartDate As Date?,
            IsProformaMaritalStatus As Boolean,
               Optional ClientID As Integer? = Nothing
            ) As ProcResult

            ' Stays Nothing unless a WebUID resolves to a user; it is passed to every Finalise
            ' call.
            Dim compositeUser As String = Nothing
            Dim SQLParameters As New List(Of SqlParameter)

            ' A TaxReturnID marks an update; Nothing means an insert, and the new id comes back
            ' through the InputOutput parameter.
            Dim isUpdate As Boolean = TaxReturnID.HasValue

            ' Default taken from RENNONOR; when a WebUID is given it is replaced by that user's
            ' HASCHANGELOG value.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            ' Stamped before validation, as in Get, so refused saves still count as activity.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' InputOutput so the procedure can return the saved id; after execution the value
                ' is read back under the name @TaxReturnID.
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                ' A stored-procedure command binds parameters by name, so the order here does not
                ' matter but every name must match a parameter of usp_SaveTaxReturn_MaritalStatus.
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("MaritalStatusID", SqlDbType.Int, ParameterDirection.Input, MaritalStatusID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("MaritalStatusText", SqlDbType.VarChar, ParameterDirection.Input, MaritalStatusText))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseFirstName", SqlDbType.VarChar, ParameterDirection.Input, SpouseFirstName))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseMiddleName", SqlDbType.VarChar, ParameterDirection.Input, SpouseMiddleName))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseLastName", SqlDbType.VarChar, ParameterDirection.Input, SpouseLastName))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseAmericanOrGreenCardYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseAmericanOrGreenCardYNAnswerID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseNationalityTypeID", SqlDbType.Int, ParameterDirection.Input, SpouseNationalityTypeID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseNationalityCountry1ID", SqlDbType.Int, ParameterDirection.Input, SpouseNationalityCountry1ID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseNationalityCountry2ID", SqlDbType.Int, ParameterDirection.Input, SpouseNationalityCountry2ID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseNationalityCountry3ID", SqlDbType.Int, ParameterDirection.Input, SpouseNationalityCountry3ID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseGreenCardYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseGreenCardYNAnswerID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseLivedUSYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseLivedUSYNAnswerID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseLivedUSStartDate", SqlDbType.Date, ParameterDirection.Input, SpouseLivedUSStartDate))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseLivedUSEndDate", SqlDbType.Date, ParameterDirection.Input, SpouseLivedUSEndDate))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseVisaTypeID", SqlDbType.Int, ParameterDirection.Input, SpouseVisaTypeID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseVisaTypeText", SqlDbType.VarChar, ParameterDirection.Input, SpouseVisaTypeText))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseBirthDate", SqlDbType.Date, ParameterDirection.Input, SpouseBirthDate))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("CompositeSpouseSocialSecurityNo", SqlDbType.VarChar, ParameterDirection.Input, CompositeSpouseSocialSecurityNo))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseOccupation", SqlDbType.VarChar, ParameterDirection.Input, SpouseOccupation))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, SpouseEmailAddress))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("InclSpouseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, InclSpouseYNAnswerID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseDeductionID", SqlDbType.Int, ParameterDirection.Input, SpouseDeductionID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseForeignIncomeYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseForeignIncomeYNAnswerID))
                ' The WebUID also goes to the procedure itself, not only to the checks below.
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseLivedWithEndDate", SqlDbType.Date, ParameterDirection.Input, SpouseLivedWithEndDate))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseLivedWithID", SqlDbType.Int, ParameterDirection.Input, SpouseLivedWithID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SpouseLivedWithStartDate", SqlDbType.Date, ParameterDirection.Input, SpouseLivedWithStartDate))
                ' The only parameter typed as a non-nullable Boolean, so the procedure always
                ' receives a value for it.
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("IsProformaMaritalStatus", SqlDbType.Bit, ParameterDirection.Input, IsProformaMaritalStatus))

                ' Built before the checks so every early return already carries the procedure
                ' name, root name and parameter list.
                Dim result As New ProcResult With {.ProcName = "usp_SaveTaxReturn_MaritalStatus", .RootName = "TaxReturn_MaritalStatus", .Parameters = SQLParameters, .ProcType = ProcType.SAVE}

                ' Same gate as in Get: under row security a save without a user is refused before
                ' any database work.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    Dim getUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not getUserResult.Success Then
                        result.Finalise(compositeUser, Nothing, getUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    compositeUser = getUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' From here on the user's own setting decides whether a change log is written.
                    hasChangeLog = getUserResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check against a fixed first argument and the user's USERROLEID; a
                    ' successful call with empty Data is treated as lacking permission, which
                    ' gives a separate message from a failed call.
                    Dim RoleSecurityResult As Framework.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, getUserResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                    If Not RoleSecurityResult.Success Then
                        result.Finalise(compositeUser, Nothing, RoleSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    Else
                        If GeneralHelpers.IsEmpty(RoleSecurityResult.Data) Then
                            result.Finalise(compositeUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return result
                        End If
                    End If

                    ' The same variable is reused for the row-security check, which is scoped by
                    ' the optional ClientID and the WebUID; empty Data again means no permission.
                    RoleSecurityResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                    If Not RoleSecurityResult.Success Then
                        result.Finalise(compositeUser, Nothing, RoleSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    Else
                        If GeneralHelpers.IsEmpty(RoleSecurityResult.Data) Then
                            result.Finalise(compositeUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                            Return result
                        End If
                    End If
                End If

                ' Shown only after all checks pass, so refused saves never show it; the outer
                ' Finally hides it either way.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Created even when change logging is off; in that case no Compare runs, so
                ' HasChanges is not met further down unless the helper reports changes by itself.
                Dim changeLogHelper As New Helpers.ChangeLogHelper(isUpdate, False, False)

                ' The Current values start empty, so for an insert, or when no current row is
                ' found, every comparison runs against Nothing (False for the proforma flag).
                Dim getResultCurrent As CacheItem = Nothing
                Dim subjectID As Integer? = Nothing
                Dim subjectText As String = Nothing
                Dim CurrentTaxReturnID As Integer? = Nothing
                Dim CurrentMaritalStatusID As Integer? = Nothing
                Dim CurrentMaritalStatusText As String = Nothing
                Dim CurrentSpouseFirstName As String = Nothing
                Dim CurrentSpouseMiddleName As String = Nothing
                Dim CurrentSpouseLastName As String = Nothing
                Dim CurrentSpouseAmericanOrGreenCardYNAnswerID As Integer? = Nothing
                Dim CurrentSpouseNationalityTypeID As Integer? = Nothing
                Dim CurrentSpouseNationalityCountry1ID As Integer? = Nothing
                Dim CurrentSpouseNationalityCountry2ID As Integer? = Nothing
                Dim CurrentSpouseNationalityCountry3ID As Integer? = Nothing
                Dim CurrentSpouseGreenCardYNAnswerID As Integer? = Nothing
                Dim CurrentSpouseLivedUSYNAnswerID As Integer? = Nothing
                Dim CurrentSpouseLivedUSStartDate As Date? = Nothing
                Dim CurrentSpouseLivedUSEndDate As Date? = Nothing
                Dim CurrentSpouseVisaTypeID As Integer? = Nothing
                Dim CurrentSpouseVisaTypeText As String = Nothing
                Dim CurrentSpouseBirthDate As Date? = Nothing
                Dim CurrentCompositeSpouseSocialSecurityNo As String = Nothing
                Dim CurrentSpouseOccupation As String = Nothing
                Dim CurrentSpouseEmailAddress As String = Nothing
                Dim CurrentInclSpouseYNAnswerID As Integer? = Nothing
                Dim CurrentSpouseDeductionID As Integer? = Nothing
                Dim CurrentSpouseForeignIncomeYNAnswerID As Integer? = Nothing
                Dim CurrentSpouseLivedWithEndDate As Date? = Nothing
                Dim CurrentSpouseLivedWithID As Integer? = Nothing
                Dim CurrentSpouseLivedWithStartDate As Date? = Nothing
                Dim CurrentIsProformaMaritalStatus As Boolean = False


                ' With change logging off, none of the reads or name lookups in this block happen,
                ' which saves one Get per looked-up field side.
                If hasChangeLog Then

                    If isUpdate Then
                        ' The stored row is read before the save so old and new values can be
                        ' compared; a failed read aborts the save before anything is written.
                        getResultCurrent = RENNONOR.DataLayer.TaxReturn_MaritalStatus.Get(TaxReturnID, WebUID)
                        If Not getResultCurrent.Success Then
                            result.Finalise(Nothing, Nothing, getResultCurrent.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If

                        ' Fields are copied only when data came back; an empty result leaves the
                        ' Current values as initialised.
                        If GeneralHelpers.IsNotEmpty(getResultCurrent.Data) Then
                            ' Field(Of Integer?), Field(Of Date?) and Field(Of String) map
                            ' database nulls to Nothing, so null columns compare as missing
                            ' values.
                            CurrentTaxReturnID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.TaxReturnID)
                            CurrentMaritalStatusID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.MaritalStatusID)
                            CurrentMaritalStatusText = getResultCurrent.Data.Rows(0).Field(Of String)(Fields.MaritalStatusText)
                            CurrentSpouseFirstName = getResultCurrent.Data.Rows(0).Field(Of String)(Fields.SpouseFirstName)
                            CurrentSpouseMiddleName = getResultCurrent.Data.Rows(0).Field(Of String)(Fields.SpouseMiddleName)
                            CurrentSpouseLastName = getResultCurrent.Data.Rows(0).Field(Of String)(Fields.SpouseLastName)
                            CurrentSpouseAmericanOrGreenCardYNAnswerID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseAmericanOrGreenCardYNAnswerID)
                            CurrentSpouseNationalityTypeID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseNationalityTypeID)
                            CurrentSpouseNationalityCountry1ID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseNationalityCountry1ID)
                            CurrentSpouseNationalityCountry2ID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseNationalityCountry2ID)
                            CurrentSpouseNationalityCountry3ID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseNationalityCountry3ID)
                            CurrentSpouseGreenCardYNAnswerID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseGreenCardYNAnswerID)
                            CurrentSpouseLivedUSYNAnswerID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseLivedUSYNAnswerID)
                            CurrentSpouseLivedUSStartDate = getResultCurrent.Data.Rows(0).Field(Of Date?)(Fields.SpouseLivedUSStartDate)
                            CurrentSpouseLivedUSEndDate = getResultCurrent.Data.Rows(0).Field(Of Date?)(Fields.SpouseLivedUSEndDate)
                            CurrentSpouseVisaTypeID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseVisaTypeID)
                            CurrentSpouseVisaTypeText = getResultCurrent.Data.Rows(0).Field(Of String)(Fields.SpouseVisaTypeText)
                            CurrentSpouseBirthDate = getResultCurrent.Data.Rows(0).Field(Of Date?)(Fields.SpouseBirthDate)
                            CurrentCompositeSpouseSocialSecurityNo = getResultCurrent.Data.Rows(0).Field(Of String)(Fields.CompositeSpouseSocialSecurityNo)
                            CurrentSpouseOccupation = getResultCurrent.Data.Rows(0).Field(Of String)(Fields.SpouseOccupation)
                            CurrentSpouseEmailAddress = getResultCurrent.Data.Rows(0).Field(Of String)(Fields.SpouseEmailAddress)
                            CurrentInclSpouseYNAnswerID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.InclSpouseYNAnswerID)
                            CurrentSpouseDeductionID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseDeductionID)
                            CurrentSpouseForeignIncomeYNAnswerID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseForeignIncomeYNAnswerID)
                            CurrentSpouseLivedWithEndDate = getResultCurrent.Data.Rows(0).Field(Of Date?)(Fields.SpouseLivedWithEndDate)
                            CurrentSpouseLivedWithID = getResultCurrent.Data.Rows(0).Field(Of Integer?)(Fields.SpouseLivedWithID)
                            CurrentSpouseLivedWithStartDate = getResultCurrent.Data.Rows(0).Field(Of Date?)(Fields.SpouseLivedWithStartDate)
                            ' Read as a plain Boolean, so this column must not be null in the
                            ' stored row, or Field throws.
                            CurrentIsProformaMaritalStatus = getResultCurrent.Data.Rows(0).Field(Of Boolean)(Fields.IsProformaMaritalStatus)
                        End If
                    End If

                    ' Each Compare gets the label, new value, current value, the two display names
                    ' (Nothing where no name applies) and a final flag that is True only for the
                    ' date fields.
                    changeLogHelper.Compare("TaxReturnID", TaxReturnID, CurrentTaxReturnID, Nothing, Nothing, False)
                    ' Id fields are also turned into names for the log text: each side that has an
                    ' id triggers its own lookup, and SafeRows(0)? gives Nothing when no row comes
                    ' back. Example: new and current MaritalStatusID both 2 still cost two
                    ' MaritalStatus.Get calls.
                    changeLogHelper.Compare("Marital Status", MaritalStatusID, CurrentMaritalStatusID,
                                            If(MaritalStatusID Is Nothing, Nothing, RENNONOR.DataLayer.MaritalStatus.Get(MaritalStatusID, WebUID).Data.SafeRows(0)?.Field(Of String)(MaritalStatus.Fields.MaritalStatusName)),
                                            If(CurrentMaritalStatusID Is Nothing, Nothing, RENNONOR.DataLayer.MaritalStatus.Get(CurrentMaritalStatusID, WebUID).Data.SafeRows(0)?.Field(Of String)(MaritalStatus.Fields.MaritalStatusName)),
                                            False)
                    changeLogHelper.Compare("Other Marital Status", MaritalStatusText, CurrentMaritalStatusText, Nothing, Nothing, False)
                    changeLogHelper.Compare("Spouse First Name", SpouseFirstName, CurrentSpouseFirstName, Nothing, Nothing, False)
                    changeLogHelper.Compare("Spouse Middle Name", SpouseMiddleName, CurrentSpouseMiddleName, Nothing, Nothing, False)
                    changeLogHelper.Compare("Spouse Last Name", SpouseLastName, CurrentSpouseLastName, Nothing, Nothing, False)
                    ' The yes/no answers are named through YNAnswer.Get, with the id in the second
                    ' argument position.
                    changeLogHelper.Compare("Spouse American or GCH?", SpouseAmericanOrGreenCardYNAnswerID, CurrentSpouseAmericanOrGreenCardYNAnswerID,
                                            If(SpouseAmericanOrGreenCardYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, SpouseAmericanOrGreenCardYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            If(CurrentSpouseAmericanOrGreenCardYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, CurrentSpouseAmericanOrGreenCardYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            False)
                    changeLogHelper.Compare("Spouse Nationality Type", SpouseNationalityTypeID, CurrentSpouseNationalityTypeID,
                                            If(SpouseNationalityTypeID Is Nothing, Nothing, RENNONOR.DataLayer.NationalityType.Get(SpouseNationalityTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(NationalityType.Fields.NationalityTypeName)),
                                            If(CurrentSpouseNationalityTypeID Is Nothing, Nothing, RENNONOR.DataLayer.NationalityType.Get(CurrentSpouseNationalityTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(NationalityType.Fields.NationalityTypeName)),
                                            False)
                    ' Each of the three nationality slots is named through Country.Get, with the
                    ' same three False flags around the id.
                    changeLogHelper.Compare("Spouse Nationality 1", SpouseNationalityCountry1ID, CurrentSpouseNationalityCountry1ID,
                                            If(SpouseNationalityCountry1ID Is Nothing, Nothing, RENNONOR.DataLayer.Country.Get(SpouseNationalityCountry1ID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.CountryName)),
                                            If(CurrentSpouseNationalityCountry1ID Is Nothing, Nothing, RENNONOR.DataLayer.Country.Get(CurrentSpouseNationalityCountry1ID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.CountryName)),
                                            False)
                    changeLogHelper.Compare("Spouse Nationality 2", SpouseNationalityCountry2ID, CurrentSpouseNationalityCountry2ID,
                                            If(SpouseNationalityCountry2ID Is Nothing, Nothing, RENNONOR.DataLayer.Country.Get(SpouseNationalityCountry2ID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.CountryName)),
                                            If(CurrentSpouseNationalityCountry2ID Is Nothing, Nothing, RENNONOR.DataLayer.Country.Get(CurrentSpouseNationalityCountry2ID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.CountryName)),
                                            False)
                    changeLogHelper.Compare("Spouse Nationality 3", SpouseNationalityCountry3ID, CurrentSpouseNationalityCountry3ID,
                                            If(SpouseNationalityCountry3ID Is Nothing, Nothing, RENNONOR.DataLayer.Country.Get(SpouseNationalityCountry3ID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.CountryName)),
                                            If(CurrentSpouseNationalityCountry3ID Is Nothing, Nothing, RENNONOR.DataLayer.Country.Get(CurrentSpouseNationalityCountry3ID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.CountryName)),
                                            False)
                    changeLogHelper.Compare("Spouse Green Card Holder?", SpouseGreenCardYNAnswerID, CurrentSpouseGreenCardYNAnswerID,
                                            If(SpouseGreenCardYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, SpouseGreenCardYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            If(CurrentSpouseGreenCardYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, CurrentSpouseGreenCardYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            False)
                    changeLogHelper.Compare("Spouse Lived US?", SpouseLivedUSYNAnswerID, CurrentSpouseLivedUSYNAnswerID,
                                            If(SpouseLivedUSYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, SpouseLivedUSYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            If(CurrentSpouseLivedUSYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, CurrentSpouseLivedUSYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            False)
                    ' Dates are compared with the final flag set to True.
                    changeLogHelper.Compare("Spouse Lived US Start Date", SpouseLivedUSStartDate, CurrentSpouseLivedUSStartDate, Nothing, Nothing, True)
                    changeLogHelper.Compare("Spouse Lived US End Date", SpouseLivedUSEndDate, CurrentSpouseLivedUSEndDate, Nothing, Nothing, True)
                    changeLogHelper.Compare("Spouse Visa Type", SpouseVisaTypeID, CurrentSpouseVisaTypeID,
                                            If(SpouseVisaTypeID Is Nothing, Nothing, RENNONOR.DataLayer.VisaType.Get(SpouseVisaTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(VisaType.Fields.VisaTypeName)),
                                            If(CurrentSpouseVisaTypeID Is Nothing, Nothing, RENNONOR.DataLayer.VisaType.Get(CurrentSpouseVisaTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(VisaType.Fields.VisaTypeName)),
                                            False)
                    changeLogHelper.Compare("Other Spouse Visa Type", SpouseVisaTypeText, CurrentSpouseVisaTypeText, Nothing, Nothing, False)
                    changeLogHelper.Compare("Spouse Date of Birth", SpouseBirthDate, CurrentSpouseBirthDate, Nothing, Nothing, True)
                    ' The social security number is compared as the plain string passed in, with
                    ' no display name.
                    changeLogHelper.Compare("Spouse Social Security No", CompositeSpouseSocialSecurityNo, CurrentCompositeSpouseSocialSecurityNo, Nothing, Nothing, False)
                    changeLogHelper.Compare("Spouse Occupation", SpouseOccupation, CurrentSpouseOccupation, Nothing, Nothing, False)
                    changeLogHelper.Compare("Spouse Email Address", SpouseEmailAddress, CurrentSpouseEmailAddress, Nothing, Nothing, False)
                    changeLogHelper.Compare("Incl Spouse on Tax Return?", InclSpouseYNAnswerID, CurrentInclSpouseYNAnswerID,
                                            If(InclSpouseYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, InclSpouseYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            If(CurrentInclSpouseYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, CurrentInclSpouseYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            False)
                    ' Deduction and lived-with ids are named through their own lookups, in the
                    ' same pattern as the marital status.
                    changeLogHelper.Compare("Spouse Deductions Claimed?", SpouseDeductionID, CurrentSpouseDeductionID,
                                            If(SpouseDeductionID Is Nothing, Nothing, RENNONOR.DataLayer.SpouseDeduction.Get(SpouseDeductionID, WebUID).Data.SafeRows(0)?.Field(Of String)(SpouseDeduction.Fields.SpouseDeductionName)),
                                            If(CurrentSpouseDeductionID Is Nothing, Nothing, RENNONOR.DataLayer.SpouseDeduction.Get(CurrentSpouseDeductionID, WebUID).Data.SafeRows(0)?.Field(Of String)(SpouseDeduction.Fields.SpouseDeductionName)),
                                            False)
                    changeLogHelper.Compare("Spouse Foreign Earnt Income?", SpouseForeignIncomeYNAnswerID, CurrentSpouseForeignIncomeYNAnswerID,
                                            If(SpouseForeignIncomeYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, SpouseForeignIncomeYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            If(CurrentSpouseForeignIncomeYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, CurrentSpouseForeignIncomeYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNAnswerName)),
                                            False)
                    changeLogHelper.Compare("Spouse Lived With End Date", SpouseLivedWithEndDate, CurrentSpouseLivedWithEndDate, Nothing, Nothing, True)
                    changeLogHelper.Compare("Spouse Lived With?", SpouseLivedWithID, CurrentSpouseLivedWithID,
                                            If(SpouseLivedWithID Is Nothing, Nothing, RENNONOR.DataLayer.LivedWith.Get(SpouseLivedWithID, WebUID).Data.SafeRows(0)?.Field(Of String)(LivedWith.Fields.LivedWithName)),
                                            If(CurrentSpouseLivedWithID Is Nothing, Nothing, RENNONOR.DataLayer.LivedWith.Get(CurrentSpouseLivedWithID, WebUID).Data.SafeRows(0)?.Field(Of String)(LivedWith.Fields.LivedWithName)),
                                            False)
                    changeLogHelper.Compare("Spouse Lived With Start Date", SpouseLivedWithStartDate, CurrentSpouseLivedWithStartDate, Nothing, Nothing, True)
                    ' The proforma flag is compared as a Boolean; on an insert the current side is
                    ' False.
                    changeLogHelper.Compare("Proforma Marital Status?", IsProformaMaritalStatus, CurrentIsProformaMaritalStatus, Nothing, Nothing, False)

                End If

                ' The save uses its own connection, separate from any connection opened during the
                ' Get calls above.
                Dim conn As New Connection
                Dim sqlComm As SqlCommand
                Dim start As Long = DateTime.Now.Ticks

                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else
                        ' The timeout comes from the data layer's settings for
                        ' usp_SaveTaxReturn_MaritalStatus.
                        sqlComm = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_MaritalStatus), .CommandText = result.ProcName}
                        sqlComm.Parameters.AddRange(SQLParameters.ToArray)
                        sqlComm.ExecuteNonQuery()
                        ' The procedure must set the output id; a DBNull raises an exception that
                        ' the general Catch turns into a failed result.
                        If sqlComm.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                            Throw New Exception("No value was returned for TaxReturnID")
                        Else
                            ' On an insert this is the new id; it becomes the key for the
                            ' change-log entry and the row re-read below.
                            result.ReturnValue = CType(sqlComm.Parameters("@TaxReturnID").Value, Integer?)
                        End If

                        ' Outside the web context the save also records a cache expiry for this
                        ' procedure through DBWebCacheExpiry.
                        If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_MaritalStatus)

                        ' Success is recorded only after the id has been read back and the expiry
                        ' step has run.
                        result.Finalise(compositeUser, start, Nothing, Nothing, Nothing, False)

                    End If

                Catch sqlExc As SqlException
                    result.Finalise(compositeUser, start, Nothing, Nothing, sqlExc, False)
                Catch exc As Exception
                    result.Finalise(compositeUser, start, Nothing, exc, Nothing, False)
                Finally

                    ' In the Finally, so related caches are expired whether the save succeeded or
                    ' failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' A log entry needs all three: logging enabled for this user, a successful
                    ' save and at least one detected change.
                    If hasChangeLog AndAlso result.Success AndAlso changeLogHelper.HasChanges Then
                        ' The row is read again after the save to get TaxReturnFullName for the
                        ' log entry, using the id the procedure returned.
                        Dim getResultAfter As CacheItem = RENNONOR.DataLayer.TaxReturn_MaritalStatus.Get(result.ReturnValue, WebUID)
                        ' The change-type argument is 2 for an update and 1 for an insert, chosen
                        ' by isUpdate.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changeLogHelper.ChangeText, result.ReturnValue,
                                                      getResultAfter.Data.SafeRows(0)?.Field(Of String)(Fields.TaxReturnFullName),
                                                      subjectID, subjectText, Constants.Enums.DBChangeLogKey.TaxReturn_MaritalStatus, WebUID, Nothing, Nothing)
                    End If

                    ' The connection is closed and disposed after the change-log step, on success
                    ' and failure alike.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                ' The result carries ReturnValue and the outcome recorded by Finalise; on the
                ' error paths it is returned the same way rather than thrown.
                Return result

            Finally
                ' Runs on every exit from the outer Try, including each refused security check.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
