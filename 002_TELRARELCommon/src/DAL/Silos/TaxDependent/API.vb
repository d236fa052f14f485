' Reads, saves and deletes tax dependent records. Reads go through a per-instance cache, and saves
' and deletes run stored procedures against the database named by the credentials given at
' construction. Each public method applies the same gate first: when RENNONOR.IsRowSecurity is
' set, a WebUID is required, and with a WebUID the user's security row supplies the username and,
' for writes, role and row checks that must return data. Get prunes expired entries from
' CacheItemList, then either reuses the newest matching entry or fills a new one from
' usp_GetTaxDependent. Save and Delete can build a change log from the row returned by
' RENNONOR.DataLayer.TaxDependent.Get, run their procedure, call the related cache expiry, and
' report through a ProcResult that Finalise completes. RENNONOR.LastActivityDateTime is stamped on
' entry, and the DAL hourglass callbacks bracket the work.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Constants.Enums
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxDependent

    ''' <summary>
    ''' Get reads and fills this instance's CacheItemList, while Save and Delete read records
    ''' through RENNONOR.DataLayer.TaxDependent, not through this instance's own Get; all three open
    ''' connections with the same stored credentials.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Server, database, user name and password passed to Connection.OpenConn each time a
        ''' method opens a connection; fixed for the life of the instance.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Cached query results for Get, searched newest expiry first. A BlockingCollection lets
        ''' the take-and-re-add pruning pass run while other threads read from or add to the list.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxDependent"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns one CacheItem for the given TaxDependentID; cached items are matched with
        ''' GeneralHelpers.ExactMatch, so a Nothing ID is looked up like any other value. WebUID
        ''' drives the security gate and is passed to ApplyLinq at the end. The item built here
        ''' becomes the answer only when no cached item matches, and it joins CacheItemList as soon
        ''' as its data has loaded.
        ''' </summary>
        Public Function [Get](Optional TaxDependentID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem

            ' Fresh item keyed by the requested ID; if the cache search finds a match this
            ' variable is replaced, and a MasterData of Nothing is what later tells the code no
            ' match was found.
            Dim returnCacheItem As New CacheItem(TaxDependentID)
            returnCacheItem.ProcName = "usp_GetTaxDependent"
            returnCacheItem.RootName = "TaxDependent"
            returnCacheItem.RootDisplayName = "TaxDependent"

            Dim compositeUsername As String = Nothing

            ' Stamped before the security gate, so even a rejected call counts as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' With row security on, a call without a WebUID gets no data: the item is
                ' finalised with its last flag set to True and returned before the cache or
                ' database is touched.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    returnCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return returnCacheItem
                End If

                If WebUID.HasValue Then
                    ' A failed lookup of the caller's security row ends the call with that
                    ' lookup's ExtendedErrorMessage; here only COMPOSITEUSERNAME is taken from it,
                    ' for Finalise.
                    Dim securityCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not securityCacheItem.Success Then
                        returnCacheItem.Finalise(compositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return returnCacheItem
                    End If
                    ' A successful lookup must carry at least one row, as Rows(0) is read without
                    ' a check.
                    compositeUsername = securityCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Each item is taken once from the head; those not yet expired are put back at
                ' the tail, so their order is kept.
                For n = 1 To CacheItemList.Count
                    ' Count is fixed when the loop starts, so items added by other threads during
                    ' the pass are not visited; an expired item is simply not re-added, and a
                    ' failed TryTake leaves that slot untouched.
                    Dim taken As CacheItem = Nothing
                    ' Example: with three items where only the second has expired, the pass takes
                    ' all three and re-adds the first and third, leaving two in their original
                    ' order.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so when several entries hold the same ID the most recently
                ' filled one wins. In either branch an item is taken only when its TaxDependentID
                ' matches the requested one under ExactMatch.
                For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.TaxDependentID, TaxDependentID) Then Continue For
                        returnCacheItem = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxDependentID, TaxDependentID) Then
                            returnCacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' No cached match: the procedure settings for usp_GetTaxDependent are read and the
                ' query runs now.
                If returnCacheItem.MasterData Is Nothing Then

                    ' Clock ticks give the item the ID that the CacheExists indexer looks up.
                    returnCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache expiry minutes and row limit are all read per procedure from
                    ' RENNONOR.DataLayer, so they can differ from those of other procedures.
                    returnCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxDependent)
                    returnCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxDependent)
                    returnCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxDependent)

                    Dim dbConnection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim resultTable As New DataTable
                    Dim executeStart As Long = Date.Now.Ticks
                    ' Parameters is set from the item's own SQLParameters, the same collection
                    ' whose array is bound to the command below.
                    returnCacheItem.Parameters = returnCacheItem.SQLParameters
                    Try
                        ' Shown only when there is a query to run; the outer Finally hides it on
                        ' every path, including cache hits where it was never shown.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception carrying ConnectionError, so it is
                        ' finalised by the generic catch like any other failure.
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dbConnection.ConnectionError)
                        End If
                        command = _
                            New SqlCommand With {
                                .Connection = dbConnection.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = returnCacheItem.QueryTimeout,
                                .CommandText = returnCacheItem.ProcName
                            }
                        command.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = command
                        ' BeginLoadData and EndLoadData suspend notifications, index maintenance
                        ' and constraint checks while Fill loads the rows.
                        resultTable.BeginLoadData()
                        adapter.Fill(resultTable)
                        resultTable.EndLoadData()
                        ' If MaxRows has no value, the comparison yields Nothing, which If treats
                        ' as False, so nothing is trimmed. Example: MaxRows 500 with 620 rows
                        ' returned sets IsMaxRows and keeps the first 500 rows in the order the
                        ' procedure sent them; exactly 500 rows is left whole.
                        If resultTable.Rows.Count > returnCacheItem.MaxRows Then
                            returnCacheItem.IsMaxRows = True
                            resultTable = resultTable.AsEnumerable.Take(returnCacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        ' MasterData is set before the item is listed, so a concurrent Get that
                        ' finds it sees a filled item; the item joins the cache before Finalise
                        ' runs on it.
                        returnCacheItem.MasterData = resultTable
                        CacheItemList.Add(returnCacheItem)

                        ' executeStart was taken before the connection opened, so Finalise
                        ' receives the start of the whole round trip.
                        returnCacheItem.Finalise(compositeUsername, executeStart, Nothing, Nothing, Nothing, False)
                    Catch sqlex As SqlException
                        returnCacheItem.Finalise(compositeUsername, executeStart, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        returnCacheItem.Finalise(compositeUsername, executeStart, Nothing, ex, Nothing, False)
                    Finally
                        ' Releases the connection and adapter whether the query succeeded or
                        ' failed.
                        dbConnection?.CloseConn()
                        dbConnection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed query returns the item as finalised, skipping the max-rows callback
                    ' and ApplyLinq.
                    If Not returnCacheItem.Success Then
                        Return returnCacheItem
                    End If

                End If

                ' Fires both for a fresh trimmed result and for a cached item that was trimmed
                ' when it was filled, so the handler hears about the limit on every such Get.
                If returnCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(returnCacheItem)
                End If

                ' What ApplyLinq returns for the caller's WebUID is the method's result, for cache
                ' hits and fresh loads alike.
                Return returnCacheItem.ApplyLinq(WebUID)

            Finally
                ' Runs on every exit, including the early security returns.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Default indexer, so api(id) tests the cache: True only when exactly one item in
        ''' CacheItemList has that CacheItemID; no match, or more than one, gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return Enumerable.Count(Of CacheItem)(Enumerable.Where(Of CacheItem)(Me.CacheItemList, Function(item As CacheItem) item.CacheItemID = id)) = 1
            End Get
        End Property

        ''' <summary>
        ''' Inserts when TaxDependentID is Nothing and updates otherwise, through
        ''' usp_SaveTaxDependent; the new or existing ID comes back in ReturnValue. ClientID is used
        ''' only for the row security check and is not sent to the procedure.
        ''' </summary>
        Public Function [Save](ByVal TaxDependentID As Nullable(Of Integer), ByVal TaxReturnID As Nullable(Of Integer), ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, ByVal TaxRelationshipID As Nullable(Of Integer), ByVal OtherRelationshipText As String, ByVal BirthDate As Nullable(Of Date), ByVal USCitizenYNAnswerID As Nullable(Of Integer), ByVal GreenCardYNAnswerID As Nullable(Of Integer), ByVal CompositeSocialSecurityNo As String, ByVal ContributionYNAnswerID As Nullable(Of Integer), ByVal FTEYNAnswerID As Nullable(Of Integer), ByVal HouseholdYNAnswerID As Nullable(Of Integer), ByVal HouseholdDays As Nullable(Of Integer), ByVal WebUID As Nullable(Of Integer), ByVal EndDate As Nullable(Of Date), ByVal StartDate As Nullable(Of Date), Optional ClientID As Nullable(Of Integer) = Nothing) As ProcResult

            Dim sqlParameters As New List(Of SqlParameter)
            Dim compositeUsername As String = Nothing

            ' Decided from the argument alone, before the procedure runs; it chooses whether
            ' before values are read and which type code the change log gets.
            Dim isUpdate As Boolean = TaxDependentID.HasValue
            ' Global default for change logging; for a caller with a WebUID, that user's
            ' HASCHANGELOG flag replaces it below.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' InputOutput so the procedure can hand back the ID, which is read after execution
                ' as "@TaxDependentID"; Nothing goes in for an insert.
                sqlParameters.Add(ParameterHelper.CreateParameter("TaxDependentID", SqlDbType.Int, ParameterDirection.InputOutput, TaxDependentID))
                sqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                sqlParameters.Add(ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
                sqlParameters.Add(ParameterHelper.CreateParameter("MiddleName", SqlDbType.VarChar, ParameterDirection.Input, MiddleName))
                sqlParameters.Add(ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
                sqlParameters.Add(ParameterHelper.CreateParameter("TaxRelationshipID", SqlDbType.Int, ParameterDirection.Input, TaxRelationshipID))
                sqlParameters.Add(ParameterHelper.CreateParameter("OtherRelationshipText", SqlDbType.VarChar, ParameterDirection.Input, OtherRelationshipText))
                sqlParameters.Add(ParameterHelper.CreateParameter("BirthDate", SqlDbType.Date, ParameterDirection.Input, BirthDate))
                sqlParameters.Add(ParameterHelper.CreateParameter("USCitizenYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USCitizenYNAnswerID))
                sqlParameters.Add(ParameterHelper.CreateParameter("GreenCardYNAnswerID", SqlDbType.Int, ParameterDirection.Input, GreenCardYNAnswerID))
                sqlParameters.Add(ParameterHelper.CreateParameter("CompositeSocialSecurityNo", SqlDbType.VarChar, ParameterDirection.Input, CompositeSocialSecurityNo))
                sqlParameters.Add(ParameterHelper.CreateParameter("ContributionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ContributionYNAnswerID))
                sqlParameters.Add(ParameterHelper.CreateParameter("FTEYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FTEYNAnswerID))
                sqlParameters.Add(ParameterHelper.CreateParameter("HouseholdYNAnswerID", SqlDbType.Int, ParameterDirection.Input, HouseholdYNAnswerID))
                sqlParameters.Add(ParameterHelper.CreateParameter("HouseholdDays", SqlDbType.Int, ParameterDirection.Input, HouseholdDays))
                sqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                sqlParameters.Add(ParameterHelper.CreateParameter("EndDate", SqlDbType.Date, ParameterDirection.Input, EndDate))
                sqlParameters.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))

                ' Built before the security gate, so rejections are reported through the same
                ' object with the procedure name and parameters attached.
                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveTaxDependent",
                    .RootName = "TaxDependent",
                    .Parameters = sqlParameters,
                    .ProcType = ProcType.SAVE}

                ' Same gate as Get: with row security on and no WebUID, the result is finalised
                ' with its last flag True and nothing is written.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    Dim securityCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not securityCacheItem.Success Then
                        result.Finalise(compositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    compositeUsername = securityCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's own change log flag overrides the global one for the rest of this
                    ' call.
                    hasChangeLog = securityCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check: the user's USERROLEID is passed along with the fixed key 561. A
                    ' failed call returns its error, and an empty result means the user may not
                    ' edit.
                    securityCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, securityCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not securityCacheItem.Success Then
                        result.Finalise(compositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    ElseIf GeneralHelpers.IsEmpty(securityCacheItem.Data) Then
                        result.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                    ' Row check for this ClientID and WebUID; again an empty result, not a failed
                    ' call, denies the save.
                    securityCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not securityCacheItem.Success Then
                        result.Finalise(compositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    ElseIf GeneralHelpers.IsEmpty(securityCacheItem.Data) Then
                        result.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                End If

                ' Shown only once the gate has passed; the outer Finally hides it on every exit.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The first flag marks the log as an update or an insert; Delete builds its helper
                ' with the second flag set instead.
                Dim changes As New ChangeLogHelper(isUpdate, False, False)

                Dim updateCacheItem As CacheItem = Nothing
                ' Before values stay Nothing for an insert, or when the update target yields no
                ' row, so every supplied field is then compared against Nothing.
                Dim cur_TaxDependentID As Integer? = Nothing,
                cur_TaxReturnID As Integer? = Nothing,
                cur_FirstName As String = Nothing,
                cur_MiddleName As String = Nothing,
                cur_LastName As String = Nothing,
                cur_TaxRelationshipID As Integer? = Nothing,
                cur_OtherRelationshipText As String = Nothing,
                cur_BirthDate As Date? = Nothing,
                cur_USCitizenYNAnswerID As Integer? = Nothing,
                cur_GreenCardYNAnswerID As Integer? = Nothing,
                cur_CompositeSocialSecurityNo As String = Nothing,
                cur_ContributionYNAnswerID As Integer? = Nothing,
                cur_FTEYNAnswerID As Integer? = Nothing,
                cur_HouseholdYNAnswerID As Integer? = Nothing,
                cur_HouseholdDays As Integer? = Nothing,
                cur_EndDate As Date? = Nothing,
                cur_StartDate As Date? = Nothing

                If hasChangeLog Then
                    If isUpdate Then
                        ' Read through RENNONOR.DataLayer.TaxDependent.Get, so the before values
                        ' may come from that cache rather than a fresh query; a failure here stops
                        ' the save before anything is written.
                        updateCacheItem = RENNONOR.DataLayer.TaxDependent.Get(TaxDependentID, WebUID)
                        If Not updateCacheItem.Success Then
                            result.Finalise(Nothing, Nothing, updateCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If

                        If GeneralHelpers.IsNotEmpty(updateCacheItem.Data) Then
                            cur_TaxDependentID = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXDEPENDENTID)
                            cur_TaxReturnID = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            cur_FirstName = updateCacheItem.Data.Rows(0).Field(Of String)(Fields.FIRSTNAME)
                            cur_MiddleName = updateCacheItem.Data.Rows(0).Field(Of String)(Fields.MIDDLENAME)
                            cur_LastName = updateCacheItem.Data.Rows(0).Field(Of String)(Fields.LASTNAME)
                            cur_TaxRelationshipID = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRELATIONSHIPID)
                            cur_OtherRelationshipText = updateCacheItem.Data.Rows(0).Field(Of String)(Fields.OTHERRELATIONSHIPTEXT)
                            cur_BirthDate = updateCacheItem.Data.Rows(0).Field(Of Date?)(Fields.BIRTHDATE)
                            cur_USCitizenYNAnswerID = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.USCITIZENYNANSWERID)
                            cur_GreenCardYNAnswerID = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.GREENCARDYNANSWERID)
                            cur_CompositeSocialSecurityNo = updateCacheItem.Data.Rows(0).Field(Of String)(Fields.COMPOSITESOCIALSECURITYNO)
                            cur_ContributionYNAnswerID = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CONTRIBUTIONYNANSWERID)
                            cur_FTEYNAnswerID = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.FTEYNANSWERID)
                            cur_HouseholdYNAnswerID = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.HOUSEHOLDYNANSWERID)
                            cur_HouseholdDays = updateCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.HOUSEHOLDDAYS)
                            cur_EndDate = updateCacheItem.Data.Rows(0).Field(Of Date?)(Fields.ENDDATE)
                            cur_StartDate = updateCacheItem.Data.Rows(0).Field(Of Date?)(Fields.STARTDATE)
                        End If
                    End If

                    ' Each Compare pairs the new value with the before value. The two extra
                    ' arguments carry display names for lookup IDs and are Nothing for plain
                    ' fields, and the last argument is True only for the date fields.
                    changes.Compare("Tax Dependent", TaxDependentID, cur_TaxDependentID, Nothing, Nothing, False)
                    changes.Compare("TaxReturnID", TaxReturnID, cur_TaxReturnID, Nothing, Nothing, False)
                    changes.Compare("First Name", FirstName, cur_FirstName, Nothing, Nothing, False)
                    changes.Compare("Middle Name", MiddleName, cur_MiddleName, Nothing, Nothing, False)
                    changes.Compare("Last Name", LastName, cur_LastName, Nothing, Nothing, False)
                    ' Names are looked up only for IDs that have a value; if SafeRows gives
                    ' Nothing, ?. yields Nothing instead of throwing.
                    changes.Compare("Relationship", TaxRelationshipID, cur_TaxRelationshipID,
                        If(TaxRelationshipID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxRelationship.Get(TaxRelationshipID, False, WebUID).Data, 0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing),
                        If(cur_TaxRelationshipID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxRelationship.Get(cur_TaxRelationshipID, False, WebUID).Data, 0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing),
                        False)
                    changes.Compare("Other Relationship", OtherRelationshipText, cur_OtherRelationshipText, Nothing, Nothing, False)
                    changes.Compare("Date of Birth", BirthDate, cur_BirthDate, Nothing, Nothing, True)
                    ' Same pattern for each YNAnswer field: up to two lookups per field, one for
                    ' the new answer and one for the current answer.
                    changes.Compare("Holds US Citizenship?", USCitizenYNAnswerID, cur_USCitizenYNAnswerID,
                        If(USCitizenYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USCitizenYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        If(cur_USCitizenYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, cur_USCitizenYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        False)
                    changes.Compare("Green Card Holder?", GreenCardYNAnswerID, cur_GreenCardYNAnswerID,
                        If(GreenCardYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, GreenCardYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        If(cur_GreenCardYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, cur_GreenCardYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        False)
                    changes.Compare("Social Security No", CompositeSocialSecurityNo, cur_CompositeSocialSecurityNo, Nothing, Nothing, False)
                    changes.Compare("CTC Contributed min 50% Costs?", ContributionYNAnswerID, cur_ContributionYNAnswerID,
                        If(ContributionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, ContributionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        If(cur_ContributionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, cur_ContributionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        False)
                    changes.Compare("In Full Time Education?", FTEYNAnswerID, cur_FTEYNAnswerID,
                        If(FTEYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FTEYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        If(cur_FTEYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, cur_FTEYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        False)
                    changes.Compare("Household Member?", HouseholdYNAnswerID, cur_HouseholdYNAnswerID,
                        If(HouseholdYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, HouseholdYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        If(cur_HouseholdYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, cur_HouseholdYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        False)
                    changes.Compare("Resident Days", HouseholdDays, cur_HouseholdDays, Nothing, Nothing, False)
                    changes.Compare("End Date", EndDate, cur_EndDate, Nothing, Nothing, True)
                    changes.Compare("Start Date", StartDate, cur_StartDate, Nothing, Nothing, True)

                End If

                Dim dbConnection As New Connection
                ' Taken here, so the start passed to Finalise is the write itself, not the
                ' security checks and change log reads before it.
                Dim executeStart As Long = Date.Now.Ticks
                Try
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    ' The timeout comes from the settings for usp_SaveTaxDependent, while
                    ' CommandText comes from result.ProcName; both name the same procedure.
                    Dim command As New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxDependent),
                        .CommandText = result.ProcName
                    }
                    command.Parameters.AddRange(sqlParameters.ToArray)

                    ' Only the output parameter is needed, not a result set.
                    command.ExecuteNonQuery()

                    ' A DBNull output means the procedure gave no ID; throwing sends this to the
                    ' generic catch, so the result is finalised as a failure.
                    If command.Parameters.Item("@TaxDependentID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxDependentID")
                    End If

                    result.ReturnValue = command.Parameters.Item("@TaxDependentID").Value

                    ' Outside the web context, the save is recorded through DBWebCacheExpiry under
                    ' this procedure's key.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxDependent)
                    End If

                    result.Finalise(compositeUsername, executeStart, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    result.Finalise(compositeUsername, executeStart, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    result.Finalise(compositeUsername, executeStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether the save succeeded or failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The change log is written only after a successful save that actually changed
                    ' a compared field, and only when change logging is on for this call.
                    If hasChangeLog AndAlso result.Success AndAlso changes.HasChanges Then

                        ' Read back by the returned ID after the cache expiry call, for the
                        ' dependent's full name and its current TaxReturnID.
                        Dim newValueCacheItem = RENNONOR.DataLayer.TaxDependent.Get(result.ReturnValue, WebUID)

                        Dim newTaxReturnID_FullName As String = Nothing
                        Dim newTaxReturnID As Integer? = GeneralHelpers.SafeRows(newValueCacheItem.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                        If newTaxReturnID.HasValue Then
                            newTaxReturnID_FullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(newTaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                        End If

                        ' Type code is 2 for an update and 1 for an insert; the entry is keyed by
                        ' the returned ID and by the tax return the record now belongs to.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changes.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(newValueCacheItem.Data, 0)?.Field(Of String)(Fields.DEPENDENTFULLNAME), newTaxReturnID, newTaxReturnID_FullName, Enums.DBChangeLogKey.TaxDependent, WebUID, Nothing, Nothing)
                    End If
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                End Try

                ' Reached after the inner Finally, so the change log write and connection cleanup
                ' have already happened.
                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one record through usp_DeleteTaxDependent after the same anonymous-caller, role
        ''' and row checks as Save; ClientID feeds only the row check.
        ''' </summary>
        Public Function [Delete](ByVal TaxDependentID As Nullable(Of Integer), Optional WebUID As Nullable(Of Integer) = Nothing, Optional ClientID As Nullable(Of Integer) = Nothing) As ProcResult

            Dim sqlParameters As New List(Of SqlParameter)
            Dim compositeUsername As String = Nothing

            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                sqlParameters.Add(ParameterHelper.CreateParameter("TaxDependentID", SqlDbType.Int, ParameterDirection.Input, TaxDependentID))
                sqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_DeleteTaxDependent",
                    .RootName = "TaxDependent",
                    .Parameters = sqlParameters,
                    .ProcType = ProcType.DELETE}

                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    Dim securityCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not securityCacheItem.Success Then
                        result.Finalise(compositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    compositeUsername = securityCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLog = securityCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    securityCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, securityCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not securityCacheItem.Success Then
                        result.Finalise(compositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    ElseIf GeneralHelpers.IsEmpty(securityCacheItem.Data) Then
                        result.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                    securityCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not securityCacheItem.Success Then
                        result.Finalise(compositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    ElseIf GeneralHelpers.IsEmpty(securityCacheItem.Data) Then
                        result.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                End If

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The helper is built with the second flag set, which marks the log as a deletion;
                ' every Compare below passes Nothing as the new value.
                Dim changes As New ChangeLogHelper(False, True, False)

                Dim deleteCacheItem As CacheItem = Nothing
                Dim del_TaxDependentID As Integer? = Nothing
                Dim del_TaxReturnID As Integer? = Nothing
                Dim del_TaxReturnID_FullName As String = Nothing

                ' The row has to be read before the delete, because afterwards there is nothing
                ' left to describe.
                If hasChangeLog Then
                    deleteCacheItem = RENNONOR.DataLayer.TaxDependent.Get(TaxDependentID, WebUID)
                    If Not deleteCacheItem.Success Then
                        result.Finalise(Nothing, Nothing, deleteCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    ' SafeRows with ?. leaves the TaxReturnID and its name as Nothing when no row
                    ' came back; the name lookup runs only with an ID.
                    del_TaxReturnID = GeneralHelpers.SafeRows(deleteCacheItem.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If del_TaxReturnID.HasValue Then
                        del_TaxReturnID_FullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(del_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    ' Field values are captured only when the row was found; otherwise no Compare
                    ' runs and no log is written below.
                    If GeneralHelpers.IsNotEmpty(deleteCacheItem.Data) Then
                        del_TaxDependentID = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXDEPENDENTID)
                        Dim del_RowTaxReturnID As Integer? = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        Dim del_FirstName As String = deleteCacheItem.Data.Rows(0).Field(Of String)(Fields.FIRSTNAME)
                        Dim del_MiddleName As String = deleteCacheItem.Data.Rows(0).Field(Of String)(Fields.MIDDLENAME)
                        Dim del_LastName As String = deleteCacheItem.Data.Rows(0).Field(Of String)(Fields.LASTNAME)
                        Dim del_TaxRelationshipID As Integer? = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRELATIONSHIPID)
                        Dim del_OtherRelationshipText As String = deleteCacheItem.Data.Rows(0).Field(Of String)(Fields.OTHERRELATIONSHIPTEXT)
                        Dim del_BirthDate As Date? = deleteCacheItem.Data.Rows(0).Field(Of Date?)(Fields.BIRTHDATE)
                        Dim del_USCitizenYNAnswerID As Integer? = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.USCITIZENYNANSWERID)
                        Dim del_GreenCardYNAnswerID As Integer? = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.GREENCARDYNANSWERID)
                        Dim del_CompositeSocialSecurityNo As String = deleteCacheItem.Data.Rows(0).Field(Of String)(Fields.COMPOSITESOCIALSECURITYNO)
                        Dim del_ContributionYNAnswerID As Integer? = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CONTRIBUTIONYNANSWERID)
                        Dim del_FTEYNAnswerID As Integer? = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.FTEYNANSWERID)
                        Dim del_HouseholdYNAnswerID As Integer? = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.HOUSEHOLDYNANSWERID)
                        Dim del_HouseholdDays As Integer? = deleteCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.HOUSEHOLDDAYS)
                        Dim del_EndDate As Date? = deleteCacheItem.Data.Rows(0).Field(Of Date?)(Fields.ENDDATE)
                        Dim del_StartDate As Date? = deleteCacheItem.Data.Rows(0).Field(Of Date?)(Fields.STARTDATE)
                        ' The old value goes in the third slot and Nothing in the second,
                        ' recording each field as removed.
                        changes.Compare("Tax Dependent", Nothing, del_TaxDependentID, Nothing, Nothing, False)
                        changes.Compare("TaxReturnID", Nothing, del_RowTaxReturnID, Nothing, Nothing, False)
                        changes.Compare("First Name", Nothing, del_FirstName, Nothing, Nothing, False)
                        changes.Compare("Middle Name", Nothing, del_MiddleName, Nothing, Nothing, False)
                        changes.Compare("Last Name", Nothing, del_LastName, Nothing, Nothing, False)
                        changes.Compare("Relationship", Nothing, del_TaxRelationshipID, Nothing,
                            If(del_TaxRelationshipID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxRelationship.Get(del_TaxRelationshipID, False, WebUID).Data, 0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing),
                            False)
                        changes.Compare("Other Relationship", Nothing, del_OtherRelationshipText, Nothing, Nothing, False)
                        changes.Compare("Date of Birth", Nothing, del_BirthDate, Nothing, Nothing, True)
                        changes.Compare("Holds US Citizenship?", Nothing, del_USCitizenYNAnswerID, Nothing,
                            If(del_USCitizenYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, del_USCitizenYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                            False)
                        changes.Compare("Green Card Holder?", Nothing, del_GreenCardYNAnswerID, Nothing,
                            If(del_GreenCardYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, del_GreenCardYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                            False)
                        changes.Compare("Social Security No", Nothing, del_CompositeSocialSecurityNo, Nothing, Nothing, False)
                        changes.Compare("CTC Contributed min 50% Costs?", Nothing, del_ContributionYNAnswerID, Nothing,
                            If(del_ContributionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, del_ContributionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                            False)
                        changes.Compare("In Full Time Education?", Nothing, del_FTEYNAnswerID, Nothing,
                            If(del_FTEYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, del_FTEYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                            False)
                        changes.Compare("Household Member?", Nothing, del_HouseholdYNAnswerID, Nothing,
                            If(del_HouseholdYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, del_HouseholdYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                            False)
                        changes.Compare("Resident Days", Nothing, del_HouseholdDays, Nothing, Nothing, False)
                        changes.Compare("End Date", Nothing, del_EndDate, Nothing, Nothing, True)
                        changes.Compare("Start Date", Nothing, del_StartDate, Nothing, Nothing, True)
                    End If
                End If

                Dim dbConnection As New Connection
                Dim executeStart As Long = Date.Now.Ticks
                Try
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    Dim command As New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxDependent),
                        .CommandText = result.ProcName
                    }
                    command.Parameters.AddRange(sqlParameters.ToArray)

                    ' No output parameter is read, so success here means only that the procedure
                    ' ran without raising.
                    command.ExecuteNonQuery()

                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxDependent)
                    End If

                    ' AndAlso stops before deleteCacheItem is touched when change logging is off,
                    ' since it is still Nothing then. The log is written inside the Try, after the
                    ' delete and before Finalise.
                    If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(deleteCacheItem.Data) Then
                        ' Uses Enums.ChangeLogType.D where Save passes numeric codes; the full
                        ' name comes from the row read before the delete.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, changes.ChangeText, del_TaxDependentID, deleteCacheItem.Data.Rows(0).Field(Of String)(Fields.DEPENDENTFULLNAME), del_TaxReturnID, del_TaxReturnID_FullName, Enums.DBChangeLogKey.TaxDependent, WebUID, Nothing, Nothing)
                    End If

                    result.Finalise(compositeUsername, executeStart, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    result.Finalise(compositeUsername, executeStart, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    result.Finalise(compositeUsername, executeStart, Nothing, ex, Nothing, False)
                Finally
                    ' Cache expiry runs on every outcome, before the connection is closed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                End Try

                Return result

            Finally
                ' Runs on every exit, including the early security and read failures.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
