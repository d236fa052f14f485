' Provides the data-access entry points for tax company records. Get reads records through the
' usp_GetTaxCompany stored procedure and keeps results in an in-memory cache list, while Save and
' Delete run usp_SaveTaxCompany and usp_DeleteTaxCompany. Each method stamps
' RENNONOR.LastActivityDateTime, applies the same row-security gate and resolves the caller's
' composite user name from WebUID. Each reports its outcome through Finalise on a CacheItem or
' ProcResult rather than by throwing. Save and Delete also check role and row permissions, compare
' fields for a change log around the write, and trigger cache expiry in their Finally blocks. All
' database work uses the credentials captured by the constructor.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.TaxCompany

''' <summary>
''' One instance owns one cache list, so every Get on the same instance shares cached results; Save
''' and Delete never touch CacheItemList directly.
''' </summary>
Public Class API

    ''' <summary>
    ''' Server, database, user name and password used by every OpenConn call in this class; set once
    ''' in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds cached Get results; BlockingCollection allows concurrent Take and Add, which the
    ''' stale-entry sweep in Get uses to rotate entries without any lock of its own.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxCompany"

    ''' <summary>
    ''' True only when exactly one cached entry carries the given CacheItemID. IDs come from
    ''' Now.Ticks when Get fetches from the database, so two fetches stamped in the same tick would
    ''' share an ID and this would return False for it, as it does for an ID not in the list.
    ''' </summary>
    Default Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Stores the credentials only; no connection is opened until a Get, Save or Delete runs.
    ''' </summary>
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the rows for the requested TaxCompanyID, from a cached entry when a matching
    ''' unexpired one exists, otherwise from usp_GetTaxCompany. Failures come back as an
    ''' unsuccessful CacheItem rather than an exception, and WebUID is required under row security
    ''' and passed on to ApplyLinq.
    ''' </summary>
    Function [Get](Optional TaxCompanyID As Integer? = Nothing, _
                   Optional WebUID As Integer? = Nothing) As CacheItem
        ' Starts as a fresh request item keyed by TaxCompanyID; it is returned as is on the early
        ' exits, or replaced below by a cached entry that matches.
        Dim cacheItemFound = New CacheItem(TaxCompanyID)
        cacheItemFound.ProcName = "usp_GetTaxCompany"
        cacheItemFound.RootName = "TaxCompany"
        cacheItemFound.RootDisplayName = "TaxCompany"
        ' Stays Nothing when no WebUID is given, so Finalise is then called without a user name.
        Dim userName As String = Nothing
        ' Every call refreshes the activity time, including calls answered from cache or rejected
        ' by security.
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            'Security Row Access
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' With row security on, a call without WebUID returns at once with the final
                ' Finalise argument True and no query run; in each method of this class, True is
                ' passed there only on this path.
                cacheItemFound.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheItemFound
            End If

            'Get CompositeUserName from WebUID
            If WebUID.HasValue Then
                ' Looks up the caller; a failed lookup copies its ExtendedErrorMessage into this
                ' result and returns before any cache or database access.
                Dim dbUserCache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUserCache.Success Then
                    cacheItemFound.Finalise(userName, Nothing, dbUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheItemFound
                End If
                ' Assumes a successful user lookup holds at least one row; an empty table would
                ' make Rows(0) throw, and because this Try has only a Finally, that exception
                ' would reach the caller.
                userName = dbUserCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'Remove stale cache
            For n = 1 To CacheItemList.Count
                ' Each pass takes one entry and re-adds it only if its ExpiryDateTime is still in
                ' the future. With the default queue ordering of BlockingCollection, Count passes
                ' visit every entry once: three entries with one expired give three takes and two
                ' adds, leaving two entries in their original order. If another call empties the
                ' list first, TryTake fails and nothing is re-added.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Find cache
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Entries are scanned latest expiry first, so when several match, the one cached
                ' most recently wins. Whether or not an entry was truncated by IsMaxRows, it is
                ' chosen only when its TaxCompanyID gives an ExactMatch with the requested one.
                If cachedItem.IsMaxRows Then
                    If Not cachedItem.TaxCompanyID.ExactMatch(TaxCompanyID) Then Continue For
                    cacheItemFound = cachedItem
                    Exit For
                Else
                    If cachedItem.TaxCompanyID.ExactMatch(TaxCompanyID) Then
                        cacheItemFound = cachedItem
                        Exit For
                    End If
                End If

            Next

            'Get from database
            If cacheItemFound.MasterData Is Nothing Then

                ' Reaching here means no cached entry with data was picked up. The request item
                ' gets a new ID from the current tick count, and its timeout, expiry minutes and
                ' row limit from the data layer settings for usp_GetTaxCompany.
                cacheItemFound.CacheItemID = Now.Ticks
                cacheItemFound.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCompany)
                cacheItemFound.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCompany)
                cacheItemFound.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCompany)

                Dim conn = New Connection
                Dim da As New SqlDataAdapter
                Dim table As New DataTable
                ' Tick count captured before connecting so Finalise can work out the elapsed time.
                Dim startTime = Now.Ticks
                ' The parameters are attached to the item before the query runs, so they are
                ' present even when the query fails.
                cacheItemFound.Parameters = cacheItemFound.SQLParameters

                Try
                    ' The hourglass is shown only on the database path; the outer Finally hides it
                    ' on every exit, cached or not.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception carrying ConnectionError, so the
                    ' general Catch below records it like any other failure.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _
                             _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    Dim sqlCommand As New SqlCommand
                    sqlCommand.Connection = conn.Conn
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    ' Uses the per-procedure timeout set above instead of the command default.
                    sqlCommand.CommandTimeout = cacheItemFound.QueryTimeout
                    sqlCommand.CommandText = cacheItemFound.ProcName
                    sqlCommand.Parameters.AddRange(cacheItemFound.SQLParameters.ToArray)
                    da.SelectCommand = sqlCommand
                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' while Fill loads rows; EndLoadData restores them.
                    table.BeginLoadData()
                    da.Fill(table)
                    table.EndLoadData()
                    'Too many rows?
                    If table.Rows.Count > cacheItemFound.MaxRows Then
                        ' Keeps at most MaxRows rows and flags the item. If MaxRows is 500 and the
                        ' procedure returns 620 rows, the first 500 in procedure order are kept
                        ' and IsMaxRows is set, which later fires HandleDALIsMaxRows.
                        cacheItemFound.IsMaxRows = True
                        table = table.AsEnumerable.Take(cacheItemFound.MaxRows).CopyToDataTable
                    End If

                    ' Data is attached before the item joins the cache, so a later lookup does not
                    ' meet this entry without data.
                    cacheItemFound.MasterData = table

                    'Add to cache
                    CacheItemList.Add(cacheItemFound)

                    ' On success Finalise records the user and start time. The two Catch blocks
                    ' pass the exception in the SqlException or general slot instead, and an item
                    ' that fails before the Add is never cached.
                    cacheItemFound.Finalise(userName, startTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    cacheItemFound.Finalise(userName, startTime, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    cacheItemFound.Finalise(userName, startTime, Nothing, ex, Nothing, False)

                Finally
                    ' Closing and disposing run on success and failure alike, so the connection
                    ' does not outlive this call.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()

                End Try

                'Return if error
                If Not cacheItemFound.Success Then
                    ' A failed fetch returns here, before ApplyLinq or the row-limit handler run.
                    Return cacheItemFound
                End If

            End If

            'Too many rows? Let user handle it
            If cacheItemFound.IsMaxRows Then
                ' Runs for every Get whose result is truncated, including results served from
                ' cache, so the handler can see the same entry more than once.
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemFound)
            End If

            'Apply linq queries and return
            Return cacheItemFound.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns made before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one tax company through usp_SaveTaxCompany and returns a ProcResult whose
    ''' ReturnValue is the TaxCompanyID the procedure writes back. Role and row checks run when
    ''' WebUID is given. A change log is written after a successful save when logging is on and at
    ''' least one field differs.
    ''' </summary>
    Function Save(TaxCompanyID As Integer?, TaxReturnID As Integer?, CompanyName As String, CountryID As Integer?, Ownership100PercentYNAnswerID As Integer?, Form5471FiledTypeID As Integer?, ContinueToFileYNAnswerID As Integer?, CompleteBeforeApril15YNAnswerID As Integer?, ExtensionYNAnswerID As Integer?, TreatAsFDEYNAnswerID As Integer?, CompanyQuestionnaireYNAnswerID As Integer?, _
                   WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim parameters = New List(Of SqlParameter)
        ' Filled from the user lookup; stays Nothing for calls without WebUID.
        Dim ext_userName As String = Nothing
        ' True whenever a TaxCompanyID is supplied. It decides whether the stored row is read for
        ' the before values, and it picks the change-log type: 2 when True, 1 when False.
        Dim ext_isNew = TaxCompanyID.HasValue
        ' Defaults to the global setting; a WebUID call replaces it with that user's HASCHANGELOG
        ' flag.
        Dim logChanges As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' TaxCompanyID is InputOutput so the procedure can hand back the ID it used, while
            ' every other parameter is input only. The list is built before the security checks,
            ' so even an early-return result carries it.
            parameters.Add(ParameterHelper.CreateParameter("TaxCompanyID", SqlDbType.Int, ParameterDirection.InputOutput, TaxCompanyID))
            parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            parameters.Add(ParameterHelper.CreateParameter("CompanyName", SqlDbType.VarChar, ParameterDirection.Input, CompanyName))
            parameters.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
            parameters.Add(ParameterHelper.CreateParameter("Ownership100PercentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, Ownership100PercentYNAnswerID))
            parameters.Add(ParameterHelper.CreateParameter("Form5471FiledTypeID", SqlDbType.Int, ParameterDirection.Input, Form5471FiledTypeID))
            parameters.Add(ParameterHelper.CreateParameter("ContinueToFileYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ContinueToFileYNAnswerID))
            parameters.Add(ParameterHelper.CreateParameter("CompleteBeforeApril15YNAnswerID", SqlDbType.Int, ParameterDirection.Input, CompleteBeforeApril15YNAnswerID))
            parameters.Add(ParameterHelper.CreateParameter("ExtensionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ExtensionYNAnswerID))
            parameters.Add(ParameterHelper.CreateParameter("TreatAsFDEYNAnswerID", SqlDbType.Int, ParameterDirection.Input, TreatAsFDEYNAnswerID))
            parameters.Add(ParameterHelper.CreateParameter("CompanyQuestionnaireYNAnswerID", SqlDbType.Int, ParameterDirection.Input, CompanyQuestionnaireYNAnswerID))
            parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim result As New ProcResult
            result.ProcName = "usp_SaveTaxCompany"
            result.RootName = "TaxCompany"
            result.Parameters = parameters
            result.ProcType = ProcType.SAVE


            'Security Row Access
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' Same gate as in Get: nothing is written and the result carries the True flag.
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then

                Dim dbUserCache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUserCache.Success Then
                    result.Finalise(ext_userName, Nothing, dbUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                ' Like Get, this assumes the successful user lookup returned at least one row.
                ext_userName = dbUserCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' From here on, the user's own change-log flag governs, overriding
                ' RENNONOR.HasChangeLog.
                logChanges = dbUserCache.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                'Security - Role
                dbUserCache = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserCache.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                ' The role check passes the fixed value 561 with the user's USERROLEID. A failed
                ' lookup ends the save with its error message, and an empty table ends it with the
                ' role-permission message.
                If Not dbUserCache.Success Then
                    result.Finalise(ext_userName, Nothing, dbUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                Else
                    If dbUserCache.Data.IsEmpty Then
                        result.Finalise(ext_userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

                'Security - Row
                dbUserCache = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                ' Row security is checked for the given ClientID, which is Nothing when omitted;
                ' an empty result ends the save with the row-permission message.
                If Not dbUserCache.Success Then
                    result.Finalise(ext_userName, Nothing, dbUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                Else
                    If dbUserCache.Data.IsEmpty Then
                        result.Finalise(ext_userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

            End If

            ' Shown only after every check passes; the outer Finally hides it either way.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' The helper takes ext_isNew as its first flag and False for the other two, where
            ' Delete passes True in the second position.
            Dim changeLogHelper As New ChangeLogHelper(ext_isNew, False, False)
            ' Holds the stored tax company row read before the write, which supplies the old
            ' values for comparison.
            Dim old_taxReturnCache As CacheItem = Nothing
            ' old_taxReturnID and old_taxReturnFullName are filled after the save for the
            ' change-log entry, while old_taxReturnID_1 holds the pre-save value used in the field
            ' comparison.
            Dim old_taxReturnID As Integer?
            Dim old_taxReturnFullName As String = Nothing
            Dim old_taxCompanyID As Integer?
            Dim old_taxReturnID_1 As Integer?
            Dim old_companyName As String = Nothing
            Dim old_countryID As Integer?
            Dim old_ownership100PercentYNAnswerID As Integer?
            Dim old_form5471FiledTypeID As Integer?
            Dim old_continueToFileYNAnswerID As Integer?
            Dim old_completeBeforeApril15YNAnswerID As Integer?
            Dim old_extensionYNAnswerID As Integer?
            Dim old_treatAsFDEYNAnswerID As Integer?
            Dim old_companyQuestionnaireYNAnswerID As Integer?

            If logChanges Then

                ' A stored row is read only when a TaxCompanyID is given; otherwise every old_
                ' value stays Nothing and each supplied field is compared against Nothing.
                If ext_isNew Then
                    ' Reads the current row through the data layer before the write. A failed read
                    ' aborts the save, while an empty result leaves the old values Nothing.
                    old_taxReturnCache = RENNONOR.DataLayer.TaxCompany.Get(TaxCompanyID, WebUID)
                    If Not old_taxReturnCache.Success Then
                        result.Finalise(Nothing, Nothing, old_taxReturnCache.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If old_taxReturnCache.Data.IsNotEmpty Then
                        ' Nullable Field types turn NULL columns into Nothing instead of throwing.
                        old_taxCompanyID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.TAXCOMPANYID)
                        old_taxReturnID_1 = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        old_companyName = old_taxReturnCache.Data.Rows(0).Field(Of String)(Fields.COMPANYNAME)
                        old_countryID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                        old_ownership100PercentYNAnswerID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.OWNERSHIP100PERCENTYNANSWERID)
                        old_form5471FiledTypeID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.FORM5471FILEDTYPEID)
                        old_continueToFileYNAnswerID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.CONTINUETOFILEYNANSWERID)
                        old_completeBeforeApril15YNAnswerID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.COMPLETEBEFOREAPRIL15YNANSWERID)
                        old_extensionYNAnswerID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.EXTENSIONYNANSWERID)
                        old_treatAsFDEYNAnswerID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.TREATASFDEYNANSWERID)
                        old_companyQuestionnaireYNAnswerID = old_taxReturnCache.Data.Rows(0).Field(Of Integer?)(Fields.COMPANYQUESTIONNAIREYNANSWERID)
                    End If
                End If

                ' Each Compare receives the label, the new value, the old value and, for lookup
                ' fields, display names for both sides. A name is fetched only for a side that has
                ' a value: saving CountryID 5 over a stored 7 makes two Country lookups, while
                ' clearing it makes one.
                changeLogHelper.Compare("TaxCompanyID", TaxCompanyID, old_taxCompanyID, Nothing, Nothing, False)
                changeLogHelper.Compare("TaxReturnID", TaxReturnID, old_taxReturnID_1, Nothing, Nothing, False)
                changeLogHelper.Compare("Company", CompanyName, old_companyName, Nothing, Nothing, False)
                changeLogHelper.Compare("Country", CountryID, old_countryID, If(CountryID.HasValue, RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), If(old_countryID.HasValue, RENNONOR.DataLayer.Country.Get(old_countryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                changeLogHelper.Compare("100% Ownership?", Ownership100PercentYNAnswerID, old_ownership100PercentYNAnswerID, If(Ownership100PercentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, Ownership100PercentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(old_ownership100PercentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_ownership100PercentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                changeLogHelper.Compare("Form 5471 Filed?", Form5471FiledTypeID, old_form5471FiledTypeID, If(Form5471FiledTypeID.HasValue, RENNONOR.DataLayer.Form5471FiledType.Get(Form5471FiledTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Form5471FiledType.Fields.FILEDTYPENAME), Nothing), If(old_form5471FiledTypeID.HasValue, RENNONOR.DataLayer.Form5471FiledType.Get(old_form5471FiledTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Form5471FiledType.Fields.FILEDTYPENAME), Nothing), False)
                changeLogHelper.Compare("Continue To File?", ContinueToFileYNAnswerID, old_continueToFileYNAnswerID, If(ContinueToFileYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ContinueToFileYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(old_continueToFileYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_continueToFileYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                changeLogHelper.Compare("Complete Before April 15th?", CompleteBeforeApril15YNAnswerID, old_completeBeforeApril15YNAnswerID, If(CompleteBeforeApril15YNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, CompleteBeforeApril15YNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(old_completeBeforeApril15YNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_completeBeforeApril15YNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                changeLogHelper.Compare("Extension?", ExtensionYNAnswerID, old_extensionYNAnswerID, If(ExtensionYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ExtensionYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(old_extensionYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_extensionYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                changeLogHelper.Compare("Treat As FDE?", TreatAsFDEYNAnswerID, old_treatAsFDEYNAnswerID, If(TreatAsFDEYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, TreatAsFDEYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(old_treatAsFDEYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_treatAsFDEYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                changeLogHelper.Compare("Company Questionnaire Completed?", CompanyQuestionnaireYNAnswerID, old_companyQuestionnaireYNAnswerID, If(CompanyQuestionnaireYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, CompanyQuestionnaireYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(old_companyQuestionnaireYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_companyQuestionnaireYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
            End If

            ' startTime is taken just before connecting, so the time Finalise receives excludes
            ' the security checks and change-log lookups.
            Dim conn = New Connection
            Dim startTime = Now.Ticks
            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _
                           _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim sqlCommand As New SqlCommand
                sqlCommand.Connection = conn.Conn
                sqlCommand.CommandType = CommandType.StoredProcedure
                ' Timeout comes from the data layer setting for usp_SaveTaxCompany.
                sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxCompany)
                sqlCommand.CommandText = result.ProcName
                sqlCommand.Parameters.AddRange(parameters.ToArray)

                ' ExecuteNonQuery fills the InputOutput parameter; the lookup below by
                ' @TaxCompanyID depends on the parameter having been created under that name.
                sqlCommand.ExecuteNonQuery()
                ' A DBNull output is treated as a failure, so a successful result always carries a
                ' TaxCompanyID in ReturnValue.
                If sqlCommand.Parameters("@TaxCompanyID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxCompanyID")
                Else
                    result.ReturnValue = sqlCommand.Parameters("@TaxCompanyID").Value
                End If

                ' Outside the web host, the save is also recorded through DBWebCacheExpiry for
                ' usp_SaveTaxCompany.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxCompany)
                End If
                result.Finalise(ext_userName, startTime, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                result.Finalise(ext_userName, startTime, Nothing, Nothing, ex, False)

            Catch ex As Exception
                result.Finalise(ext_userName, startTime, Nothing, ex, Nothing, False)

            Finally
                ' Runs whether or not the save succeeded. It comes before the re-read below, so
                ' any cache it expires is not served to that read.
                CacheExpiry.ExpireSaveRelatedCache()
                ' The log is written only for a successful save that changed something. The saved
                ' row is re-read by ReturnValue to get its TAXRETURNID and TAXCOMPANYFULLNAME, and
                ' the tax return's full name is fetched only when that ID exists.
                If logChanges AndAlso result.Success AndAlso changeLogHelper.HasChanges Then
                    Dim master As CacheItem = RENNONOR.DataLayer.TaxCompany.Get(result.ReturnValue, WebUID)
                    old_taxReturnID = master.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If old_taxReturnID.HasValue Then
                        old_taxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(old_taxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    ' The entry is keyed by DBChangeLogKey.TaxCompany and the saved ID; the ?.
                    ' operator yields Nothing for the full name when SafeRows(0) gives no row.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(ext_isNew, 2, 1), changeLogHelper.ChangeText, result.ReturnValue, master.Data.SafeRows(0)?.Field(Of String)(Fields.TAXCOMPANYFULLNAME), old_taxReturnID, old_taxReturnFullName, Constants.Enums.DBChangeLogKey.TaxCompany, WebUID, Nothing, Nothing)
                End If

                ' Connection cleanup follows the change-log step and runs on every path through
                ' the inner Try.
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()

            End Try

            ' Failures are reported only through the result, so callers must check Success.
            Return result

        Finally
            ' Hides the hourglass on every return, including the security exits made before it was
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
    ''' <summary>
    ''' Deletes one tax company through usp_DeleteTaxCompany after the same security gate as Save.
    ''' When logging is on, the stored row is read first, while it still exists, and each of its
    ''' fields is logged with Nothing as the new value.
    ''' </summary>
    Function Delete(TaxCompanyID As Integer?, _
                    Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim parameters = New List(Of SqlParameter)
        Dim ext_userName As String = Nothing
        Dim logChanges As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Unlike Save, TaxCompanyID is input only, and ReturnValue is never assigned in this
            ' method.
            parameters.Add(ParameterHelper.CreateParameter("TaxCompanyID", SqlDbType.Int, ParameterDirection.Input, TaxCompanyID))
            parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim result As New ProcResult
            result.ProcName = "usp_DeleteTaxCompany"
            result.RootName = "TaxCompany"
            result.Parameters = parameters
            result.ProcType = ProcType.DELETE


            'Security Row Access
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then

                ' The caller lookup, role check and row check repeat Save's sequence, with the
                ' same messages and early returns.
                Dim dbUserCache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUserCache.Success Then
                    result.Finalise(ext_userName, Nothing, dbUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                ext_userName = dbUserCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                logChanges = dbUserCache.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                'Security - Role
                dbUserCache = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserCache.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not dbUserCache.Success Then
                    result.Finalise(ext_userName, Nothing, dbUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                Else
                    If dbUserCache.Data.IsEmpty Then
                        result.Finalise(ext_userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

                'Security - Row
                dbUserCache = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not dbUserCache.Success Then
                    result.Finalise(ext_userName, Nothing, dbUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                Else
                    If dbUserCache.Data.IsEmpty Then
                        result.Finalise(ext_userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Created with True as the second flag, where Save passes False.
            Dim changeLogHelper As New ChangeLogHelper(False, True, False)
            Dim taxCompanyCache As CacheItem = Nothing
            Dim old_taxReturnID As Integer?
            Dim old_taxReturnFullName As String = Nothing
            Dim old_taxCompanyID As Integer?
            Dim old_taxReturnID_1 As Integer?
            Dim old_companyName As String = Nothing
            Dim old_countryID As Integer?
            Dim old_ownership100PercentYNAnswerID As Integer?
            Dim old_form5471FiledTypeID As Integer?
            Dim old_continueToFileYNAnswerID As Integer?
            Dim old_completeBeforeApril15YNAnswerID As Integer?
            Dim old_extensionYNAnswerID As Integer?
            Dim old_treatAsFDEYNAnswerID As Integer?
            Dim old_companyQuestionnaireYNAnswerID As Integer?

            If logChanges Then
                ' This is the pre-delete read, and a failure here aborts before anything is
                ' deleted. An empty result still lets the delete run, but no fields are compared
                ' and no log is written.
                taxCompanyCache = RENNONOR.DataLayer.TaxCompany.Get(TaxCompanyID, WebUID)
                If Not taxCompanyCache.Success Then
                    result.Finalise(Nothing, Nothing, taxCompanyCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' The tax return name is looked up only when the stored row has a TAXRETURNID;
                ' SafeRows(0)?. yields Nothing when there is no row.
                old_taxReturnID = taxCompanyCache.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                If old_taxReturnID IsNot Nothing Then
                    old_taxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(old_taxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If

                If taxCompanyCache.Data.IsNotEmpty Then
                    old_taxCompanyID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.TAXCOMPANYID)
                    old_taxReturnID_1 = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                    old_companyName = taxCompanyCache.Data.Rows(0).Field(Of String)(Fields.COMPANYNAME)
                    old_countryID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                    old_ownership100PercentYNAnswerID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.OWNERSHIP100PERCENTYNANSWERID)
                    old_form5471FiledTypeID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.FORM5471FILEDTYPEID)
                    old_continueToFileYNAnswerID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.CONTINUETOFILEYNANSWERID)
                    old_completeBeforeApril15YNAnswerID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.COMPLETEBEFOREAPRIL15YNANSWERID)
                    old_extensionYNAnswerID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.EXTENSIONYNANSWERID)
                    old_treatAsFDEYNAnswerID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.TREATASFDEYNANSWERID)
                    old_companyQuestionnaireYNAnswerID = taxCompanyCache.Data.Rows(0).Field(Of Integer?)(Fields.COMPANYQUESTIONNAIREYNANSWERID)

                    ' Each field is compared with Nothing as its new value, so every non-empty old
                    ' value is recorded as removed; display names are fetched only for the old
                    ' side.
                    changeLogHelper.Compare("TaxCompanyID", Nothing, old_taxCompanyID, Nothing, Nothing, False)
                    changeLogHelper.Compare("TaxReturnID", Nothing, old_taxReturnID_1, Nothing, Nothing, False)
                    changeLogHelper.Compare("Company", Nothing, old_companyName, Nothing, Nothing, False)
                    changeLogHelper.Compare("Country", Nothing, old_countryID, Nothing, If(old_countryID.HasValue, RENNONOR.DataLayer.Country.Get(old_countryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                    changeLogHelper.Compare("100% Ownership?", Nothing, old_ownership100PercentYNAnswerID, Nothing, If(old_ownership100PercentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_ownership100PercentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLogHelper.Compare("Form 5471 Filed?", Nothing, old_form5471FiledTypeID, Nothing, If(old_form5471FiledTypeID.HasValue, RENNONOR.DataLayer.Form5471FiledType.Get(old_form5471FiledTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Form5471FiledType.Fields.FILEDTYPENAME), Nothing), False)
                    changeLogHelper.Compare("Continue To File?", Nothing, old_continueToFileYNAnswerID, Nothing, If(old_continueToFileYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_continueToFileYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLogHelper.Compare("Complete Before April 15th?", Nothing, old_completeBeforeApril15YNAnswerID, Nothing, If(old_completeBeforeApril15YNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_completeBeforeApril15YNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLogHelper.Compare("Extension?", Nothing, old_extensionYNAnswerID, Nothing, If(old_extensionYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_extensionYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLogHelper.Compare("Treat As FDE?", Nothing, old_treatAsFDEYNAnswerID, Nothing, If(old_treatAsFDEYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_treatAsFDEYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLogHelper.Compare("Company Questionnaire Completed?", Nothing, old_companyQuestionnaireYNAnswerID, Nothing, If(old_companyQuestionnaireYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, old_companyQuestionnaireYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

                End If

            End If

            ' startTime excludes the security checks and pre-delete reads.
            Dim conn = New Connection
            Dim startTime = Now.Ticks
            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _
                           _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim sqlCommand As New SqlCommand
                sqlCommand.Connection = conn.Conn
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxCompany)
                sqlCommand.CommandText = result.ProcName
                sqlCommand.Parameters.AddRange(parameters.ToArray)

                ' No output is read; success means only that the procedure ran without raising an
                ' error.
                sqlCommand.ExecuteNonQuery()

                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxCompany)
                End If
                ' taxCompanyCache is always assigned when logChanges is True, because logChanges
                ' does not change after the pre-delete read, and AndAlso skips the Data access
                ' otherwise. The entry uses ChangeLogType.D with the pre-delete ID and names.
                If logChanges AndAlso taxCompanyCache.Data.IsNotEmpty Then
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLogHelper.ChangeText, old_taxCompanyID, taxCompanyCache.Data.Rows(0).Field(Of String)(Fields.TAXCOMPANYFULLNAME), old_taxReturnID, old_taxReturnFullName, Constants.Enums.DBChangeLogKey.TaxCompany, WebUID, Nothing, Nothing)
                End If
                result.Finalise(ext_userName, startTime, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                result.Finalise(ext_userName, startTime, Nothing, Nothing, ex, False)

            Catch ex As Exception
                result.Finalise(ext_userName, startTime, Nothing, ex, Nothing, False)

            Finally
                ' Runs on success and failure alike, before the connection is released.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            ' As with Save, errors surface only through result.Success.
            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
