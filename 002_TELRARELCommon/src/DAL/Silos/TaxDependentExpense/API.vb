' Reads, saves and deletes tax dependent expense rows through stored procedures, with an in-memory
' cache of read results. Get drops expired cache entries, looks for a cached match, and otherwise
' runs usp_GetTaxDependentExpense, caps the rows and caches the result. Save and Delete check the
' user's role and row security, build change-log text from before and after values, and run their
' procedure. Afterwards they expire related caches through CacheExpiry, whether or not the call
' succeeded. All three methods update Helpers.RENNONOR.LastActivityDateTime on entry, and their
' outer Finally always calls HideDALHourGlass.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxDependentExpense

''' <summary>
''' Each instance holds its own cache list and the credentials it was built with, so two instances
''' never share cached results.
''' </summary>
Public Class API

#Region " Variables "

    ''' <summary>
    ''' Set once in the constructor and used for every connection opened by Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#End Region

#Region " Properties "
    ''' <summary>
    ''' Thread-safe store of cached query results, shared by all calls on this instance; Get removes
    ''' expired items from it and appends new results to it.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxDependentExpense"

    ''' <summary>
    ''' Default property, so callers can write api(id); it returns True only when exactly one cached
    ''' item has that CacheItemID, so both zero matches and duplicate IDs give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Constructor "

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Get "
    ''' <summary>
    ''' Returns the rows for one expense ID, or the cached result for a Nothing ID, with Get on the
    ''' database only when no unexpired cached item matches. The result then passes through
    ''' ApplyLinq for the given WebUID.
    ''' </summary>
    Public Function [Get](
        Optional ByVal TaxDependentExpenseID As Integer? = Nothing,
        Optional WebUID As Integer? = Nothing) As CacheItem
        ' This fresh item is the result unless the cache search below replaces it with a stored
        ' item.
        Dim cacheResult As New CacheItem(TaxDependentExpenseID)
        cacheResult.ProcName = "usp_GetTaxDependentExpense"
        cacheResult.RootName = "TaxDependentExpense"
        cacheResult.RootDisplayName = "TaxDependentExpense"
        Dim compositeUsername As String = Nothing

        ' Set before any check, so even calls refused by security count as activity.
        Helpers.RENNONOR.LastActivityDateTime = Date.Now 'Application is active

        Try
            ' When row security is on, a call without a WebUID is finalised with its last flag set
            ' and returned at once, before any cache or database work.
            If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                cacheResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheResult
            End If

            ' A failed user lookup returns that error unchanged; on success, Rows(0) assumes the
            ' lookup returned at least one row.
            If WebUID.HasValue Then
                Dim userCacheResult = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userCacheResult.Success Then
                    cacheResult.Finalise(compositeUsername, Nothing, userCacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheResult
                End If
                compositeUsername = userCacheResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' The loop count is read once, so each item present at the start is taken once;
            ' unexpired items go back to the end of the queue and expired ones are dropped. For
            ' example, with 3 items of which 1 has expired, 2 remain afterwards.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Items are checked from the latest expiry down, and the first whose ID passes
            ' ExactMatch against the requested ID replaces the fresh item; the IsMaxRows flag only
            ' decides which branch tests the match.
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If Not Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxDependentExpenseID, TaxDependentExpenseID) Then Continue For
                    cacheResult = cachedItem
                    Exit For
                ElseIf Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxDependentExpenseID, TaxDependentExpenseID) Then
                    cacheResult = cachedItem
                    Exit For
                End If
            Next

            ' A MasterData value marks a usable cached item; without one, the procedure is run and
            ' the new item is filled in.
            If cacheResult.MasterData Is Nothing Then
                ' The current tick count serves as the new entry's CacheItemID, which CacheExists
                ' looks up.
                cacheResult.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap all come from per-procedure settings keyed
                ' on the same enum value.
                cacheResult.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDependentExpense)
                cacheResult.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDependentExpense)
                cacheResult.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDependentExpense)
                Dim connection As New DAL.Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTick = Date.Now.Ticks
                cacheResult.Parameters = cacheResult.SQLParameters

                Try
                    Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception carrying ConnectionError, so it
                    ' reaches the general Catch and is finalised like any other failure.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheResult.QueryTimeout,
                        .CommandText = cacheResult.ProcName
                    }

                    cmd.Parameters.AddRange(cacheResult.SQLParameters.ToArray)
                    da.SelectCommand = cmd

                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads the rows, and EndLoadData turns them back on.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Rows beyond the cap are cut and the item is flagged. For example, with
                    ' MaxRows 500 and 750 rows returned, the first 500 are kept and IsMaxRows
                    ' becomes True. If MaxRows is Nothing, the comparison yields Nothing, which If
                    ' treats as False, so nothing is cut.
                    If dt.Rows.Count > cacheResult.MaxRows Then
                        cacheResult.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheResult.MaxRows.Value).CopyToDataTable
                    End If

                    cacheResult.MasterData = dt

                    ' Only a successful fill reaches this line, so failed queries are never
                    ' cached; the item is added before Finalise runs.
                    CacheItemList.Add(cacheResult)

                    cacheResult.Finalise(compositeUsername, startTick, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors go in Finalise's fifth argument and all other exceptions in its
                    ' fourth, so the result can report the two kinds apart.
                    cacheResult.Finalise(compositeUsername, startTick, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheResult.Finalise(compositeUsername, startTick, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure alike, so the connection and adapter are always
                    ' released.
                    connection?.CloseConn()
                    connection.Dispose()
                    da.Dispose()
                End Try

                ' A failed query returns here, skipping both the max-rows handler and ApplyLinq.
                If Not cacheResult.Success Then
                    Return cacheResult
                End If
            End If

            ' IsMaxRows is stored on the cached item, so the handler fires again on later cache
            ' hits of a capped result.
            If cacheResult.IsMaxRows Then
                Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)
            End If

            ' The returned value comes from ApplyLinq given the WebUID, not from the stored item
            ' itself.
            Return cacheResult.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit, including the early security returns where the hourglass was
            ' never shown.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

#Region " Save "
    ''' <summary>
    ''' Inserts when TaxDependentExpenseID is Nothing and updates otherwise, returning the saved ID
    ''' in ReturnValue. For a WebUID it first checks the user, the role and row security, and it
    ''' writes a change-log entry when logging is on and values changed.
    ''' </summary>
    Public Function Save(
         ByVal TaxDependentExpenseID As Integer?,
ByVal TaxDependentProviderID As Integer?,
ByVal TaxDependentID As Integer?,
ByVal CurrencyID As Integer?,
ByVal ExpenseAmt As Decimal?,
         Optional ByVal WebUID As Integer? = Nothing,
Optional ByVal ClientID As Integer? = Nothing) As DAL.Framework.ProcResult
        Dim procParams As New List(Of SqlParameter)
        Dim compositeUsername As String = Nothing
        ' A missing ID means a new record; this later picks the change-log type and whether old
        ' values are loaded.
        Dim existingRecord As Boolean = TaxDependentExpenseID.HasValue
        ' The global setting is the default; when a WebUID is given, the user's own HASCHANGELOG
        ' value replaces it.
        Dim hasChangeLog As Boolean = Helpers.RENNONOR.HasChangeLog
        Dim ProcResult As DAL.Framework.ProcResult

        Helpers.RENNONOR.LastActivityDateTime = Date.Now 'Application is active

        Try
            ' InputOutput lets the procedure send back the ID, which is the only way a new
            ' record's ID reaches ReturnValue.
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxDependentExpenseID", SqlDbType.Int, ParameterDirection.InputOutput, TaxDependentExpenseID))
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxDependentProviderID", SqlDbType.Int, ParameterDirection.Input, TaxDependentProviderID))
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxDependentID", SqlDbType.Int, ParameterDirection.Input, TaxDependentID))
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExpenseAmt", SqlDbType.Decimal, ParameterDirection.Input, ExpenseAmt))
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' Built before the security checks, so every early return still carries the procedure
            ' name and parameters.
            ProcResult = New DAL.Framework.ProcResult With {
                .ProcName = "usp_SaveTaxDependentExpense",
                .RootName = "TaxDependentExpense",
                .Parameters = procParams,
                .ProcType = DAL.Constants.Enums.ProcType.SAVE
            }

            ' Same row-security gate as in Get: no WebUID while row security is on ends the call
            ' before any write.
            If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ProcResult
            End If

            If WebUID.HasValue Then
                Dim userCacheResult = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userCacheResult.Success Then
                    ProcResult.Finalise(compositeUsername, Nothing, userCacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If
                compositeUsername = userCacheResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = userCacheResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' The fixed value 561 is passed with the user's role ID; an empty result ends the
                ' save with the role-permission message.
                userCacheResult = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userCacheResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not userCacheResult.Success Then
                    ProcResult.Finalise(compositeUsername, Nothing, userCacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If

                If Helpers.GeneralHelpers.IsEmpty(userCacheResult.Data) Then
                    ProcResult.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return ProcResult
                End If
                ' Checks row access for the given ClientID and user; an empty result means no
                ' access and ends the save with the row-permission message.
                userCacheResult = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userCacheResult.Success Then
                    ProcResult.Finalise(compositeUsername, Nothing, userCacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If

                If Helpers.GeneralHelpers.IsEmpty(userCacheResult.Data) Then
                    ProcResult.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return ProcResult
                End If
            End If

            ' Shown only once all checks have passed.
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changeLogHelper As New DAL.Helpers.ChangeLogHelper(existingRecord, False, False)


            Dim ExpenseData As CacheItem = Nothing

            Dim TaxReturnID As Integer? = Nothing

            Dim TaxReturnFullName As String = Nothing

            Dim TaxDependentExpenseIDOld As Integer? = Nothing
            Dim TaxDependentProviderIDOld As Integer? = Nothing
            Dim TaxDependentIDOld As Integer? = Nothing
            Dim CurrencyIDOld As Integer? = Nothing
            Dim ExpenseAmtOld As Decimal? = Nothing

            ' Old values are loaded only for an existing record. If that read fails, Save returns
            ' the error before writing anything. If it returns no row, the old values stay Nothing
            ' and every field compares against Nothing.
            If hasChangeLog Then
                If existingRecord Then
                    ' This goes through this data layer's own TaxDependentExpense.Get, so the old
                    ' values may come from a cached result.
                    ExpenseData = Helpers.RENNONOR.DataLayer.TaxDependentExpense.Get(TaxDependentExpenseID, WebUID)
                    If Not ExpenseData.Success Then
                        ProcResult.Finalise(Nothing, Nothing, ExpenseData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    End If

                    If Helpers.GeneralHelpers.IsNotEmpty(ExpenseData.Data) Then
                        TaxDependentExpenseIDOld = ExpenseData.Data.Rows(0).Field(Of Integer?)(Fields.TAXDEPENDENTEXPENSEID)
                        TaxDependentProviderIDOld = ExpenseData.Data.Rows(0).Field(Of Integer?)(Fields.TAXDEPENDENTPROVIDERID)
                        TaxDependentIDOld = ExpenseData.Data.Rows(0).Field(Of Integer?)(Fields.TAXDEPENDENTID)
                        CurrencyIDOld = ExpenseData.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                        ExpenseAmtOld = ExpenseData.Data.Rows(0).Field(Of Decimal?)(Fields.EXPENSEAMT)

                    End If
                End If

                ' Each lookup for a display name runs only when its ID has a value, and
                ' SafeRows(0)?. yields Nothing when the lookup finds no row, so a missing
                ' provider, dependent or currency logs a blank name rather than failing.
                changeLogHelper.Compare("TaxDependentExpenseID", TaxDependentExpenseID, TaxDependentExpenseIDOld, Nothing, Nothing, False)
                changeLogHelper.Compare("Childcare Provider", TaxDependentProviderID, TaxDependentProviderIDOld, If(TaxDependentProviderID.HasValue, Helpers.RENNONOR.DataLayer.TaxDependentProvider.Get(TaxDependentProviderID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.TAXDEPENDENTPROVIDERFULLNAME), Nothing), If(TaxDependentProviderIDOld.HasValue, Helpers.RENNONOR.DataLayer.TaxDependentProvider.Get(TaxDependentProviderIDOld, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.TAXDEPENDENTPROVIDERFULLNAME), Nothing), False)
                changeLogHelper.Compare("Tax Dependent", TaxDependentID, TaxDependentIDOld, If(TaxDependentID.HasValue, Helpers.RENNONOR.DataLayer.TaxDependent.Get(TaxDependentID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxDependent.Fields.DEPENDENTFULLNAME), Nothing), If(TaxDependentIDOld.HasValue, Helpers.RENNONOR.DataLayer.TaxDependent.Get(TaxDependentIDOld, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxDependent.Fields.DEPENDENTFULLNAME), Nothing), False)
                changeLogHelper.Compare("Currency", CurrencyID, CurrencyIDOld, If(CurrencyID.HasValue, Helpers.RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing), If(CurrencyIDOld.HasValue, Helpers.RENNONOR.DataLayer.Currency.Get(CurrencyIDOld, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
                changeLogHelper.Compare("Expense Amt", ExpenseAmt, ExpenseAmtOld, Nothing, Nothing, False)
            End If


            Dim connection As New DAL.Framework.Connection
            Dim cmd As SqlCommand
            Dim startTick = Date.Now.Ticks

            Try
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                cmd = New SqlCommand With {
                    .Connection = connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxDependentExpense),
                    .CommandText = ProcResult.ProcName
                }

                cmd.Parameters.AddRange(procParams.ToArray)
                ' After the call, the procedure must have set the output ID; a DBNull there
                ' becomes an exception and a failed result.
                cmd.ExecuteNonQuery()

                If cmd.Parameters("@TaxDependentExpenseID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxDependentExpenseID")
                ' For an update the procedure's output value is returned, which is normally the ID
                ' that was passed in.
                ProcResult.ReturnValue = DirectCast(cmd.Parameters("@TaxDependentExpenseID").Value, Integer?)

                ' DBWebCacheExpiry.Save is called only when Helpers.RENNONOR.IsWeb is False.
                If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxDependentExpense)

                ProcResult.Finalise(compositeUsername, startTick, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                ProcResult.Finalise(compositeUsername, startTick, Nothing, Nothing, ex, False)
            Catch ex As Exception
                ProcResult.Finalise(compositeUsername, startTick, Nothing, ex, Nothing, False)
            Finally

                ' The cache is expired in Finally, so related cached reads are dropped even when
                ' the save failed.
                CacheExpiry.ExpireSaveRelatedCache()

                ' The saved row is re-read by ReturnValue to get its TaxReturnID and full name, so
                ' a new record gets its log entry under the ID the database gave it.
                If hasChangeLog AndAlso ProcResult.Success AndAlso changeLogHelper.HasChanges Then
                    ExpenseData = Helpers.RENNONOR.DataLayer.TaxDependentExpense.Get(ProcResult.ReturnValue, WebUID)
                    TaxReturnID = ExpenseData.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)

                    If TaxReturnID.HasValue Then
                        TaxReturnFullName = Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If

                    ' The log type argument is 2 for an existing record and 1 for a new one,
                    ' matching existingRecord as computed at entry.
                    Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(existingRecord, 2, 1), changeLogHelper.ChangeText, ProcResult.ReturnValue, ExpenseData.Data.SafeRows(0)?.Field(Of String)(Fields.TAXDEPENDENTEXPENSEFULLNAME), TaxReturnID, TaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxDependentExpense, WebUID, Nothing, Nothing)
                End If

                connection?.CloseConn()
                connection.Dispose()

            End Try

            ' Returned after the inner Finally, so it already holds success or the caught error.
            Return ProcResult
        Finally
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#Region " Delete "
    ''' <summary>
    ''' Deletes one expense by ID after the same user, role and row-security checks as Save. When
    ''' change logging is on and the row could be read beforehand, it records every field's old
    ''' value as a deletion log entry.
    ''' </summary>
    Public Function Delete(
         ByVal TaxDependentExpenseID As Integer?,
         Optional WebUID As Integer? = Nothing,
 Optional ByVal ClientID As Integer? = Nothing) As DAL.Framework.ProcResult

        Dim procParams As New List(Of SqlParameter)
        Dim compositeUsername As String = Nothing
        Dim hasChangeLog As Boolean = Helpers.RENNONOR.HasChangeLog
        Dim ProcResult As DAL.Framework.ProcResult

        Helpers.RENNONOR.LastActivityDateTime = Date.Now 'Application is active

        Try
            ' Plain Input here, since Delete sends back no ID.
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxDependentExpenseID", SqlDbType.Int, ParameterDirection.Input, TaxDependentExpenseID))
            procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ProcResult = New DAL.Framework.ProcResult With {
                .ProcName = "usp_DeleteTaxDependentExpense",
                .RootName = "TaxDependentExpense",
                .Parameters = procParams,
                .ProcType = DAL.Constants.Enums.ProcType.DELETE
            }

            If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ProcResult
            End If

            If WebUID.HasValue Then
                Dim userCacheResult = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userCacheResult.Success Then
                    ProcResult.Finalise(compositeUsername, Nothing, userCacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If
                compositeUsername = userCacheResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = userCacheResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                userCacheResult = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userCacheResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not userCacheResult.Success Then
                    ProcResult.Finalise(compositeUsername, Nothing, userCacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If

                If Helpers.GeneralHelpers.IsEmpty(userCacheResult.Data) Then
                    ProcResult.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return ProcResult
                End If
                userCacheResult = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userCacheResult.Success Then
                    ProcResult.Finalise(compositeUsername, Nothing, userCacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If

                If Helpers.GeneralHelpers.IsEmpty(userCacheResult.Data) Then
                    ProcResult.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return ProcResult
                End If
            End If

            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' Built with different flags than in Save, and its Compare calls below always pass
            ' Nothing as the new value.
            Dim changeLogHelper As New DAL.Helpers.ChangeLogHelper(False, True, False)

            Dim ExpenseData As CacheItem = Nothing

            Dim TaxReturnID As Integer? = Nothing

            Dim TaxReturnFullName As String = Nothing
            Dim TaxDependentExpenseIDOld As Integer? = Nothing
            Dim TaxDependentProviderIDOld As Integer? = Nothing
            Dim TaxDependentIDOld As Integer? = Nothing
            Dim CurrencyIDOld As Integer? = Nothing
            Dim ExpenseAmtOld As Decimal? = Nothing

            ' The row, its tax return and its old values are read before the delete procedure
            ' runs, and a failed read ends Delete before anything is removed.
            If hasChangeLog Then
                ExpenseData = Helpers.RENNONOR.DataLayer.TaxDependentExpense.Get(TaxDependentExpenseID, WebUID)
                If Not ExpenseData.Success Then
                    ProcResult.Finalise(Nothing, Nothing, ExpenseData.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If
                ' SafeRows(0)?. leaves TaxReturnID as Nothing when no row came back, so the tax
                ' return lookup is skipped.
                TaxReturnID = ExpenseData.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                If TaxReturnID.HasValue Then
                    TaxReturnFullName = Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If

                If Helpers.GeneralHelpers.IsNotEmpty(ExpenseData.Data) Then
                    TaxDependentExpenseIDOld = ExpenseData.Data.Rows(0).Field(Of Integer?)(Fields.TAXDEPENDENTEXPENSEID)
                    TaxDependentProviderIDOld = ExpenseData.Data.Rows(0).Field(Of Integer?)(Fields.TAXDEPENDENTPROVIDERID)
                    TaxDependentIDOld = ExpenseData.Data.Rows(0).Field(Of Integer?)(Fields.TAXDEPENDENTID)
                    CurrencyIDOld = ExpenseData.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                    ExpenseAmtOld = ExpenseData.Data.Rows(0).Field(Of Decimal?)(Fields.EXPENSEAMT)

                    ' Passing Nothing as each new value records every old field as removed; these
                    ' calls run only when the row existed.
                    changeLogHelper.Compare("TaxDependentExpenseID", Nothing, TaxDependentExpenseIDOld, Nothing, Nothing, False)
                    changeLogHelper.Compare("Childcare Provider", Nothing, TaxDependentProviderIDOld, Nothing, If(TaxDependentProviderIDOld.HasValue, Helpers.RENNONOR.DataLayer.TaxDependentProvider.Get(TaxDependentProviderIDOld, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.TAXDEPENDENTPROVIDERFULLNAME), Nothing), False)
                    changeLogHelper.Compare("Tax Dependent", Nothing, TaxDependentIDOld, Nothing, If(TaxDependentIDOld.HasValue, Helpers.RENNONOR.DataLayer.TaxDependent.Get(TaxDependentIDOld, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxDependent.Fields.DEPENDENTFULLNAME), Nothing), False)
                    changeLogHelper.Compare("Currency", Nothing, CurrencyIDOld, Nothing, If(CurrencyIDOld.HasValue, Helpers.RENNONOR.DataLayer.Currency.Get(CurrencyIDOld, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
                    changeLogHelper.Compare("Expense Amt", Nothing, ExpenseAmtOld, Nothing, Nothing, False)
                End If
            End If

            Dim connection As New DAL.Framework.Connection
            Dim cmd As SqlCommand
            Dim startTick = Date.Now.Ticks

            Try
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                cmd = New SqlCommand With {
                    .Connection = connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxDependentExpense),
                    .CommandText = ProcResult.ProcName
                }

                cmd.Parameters.AddRange(procParams.ToArray)
                cmd.ExecuteNonQuery()

                If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxDependentExpense)

                ' Logged only when logging is on and the row was found beforehand, with the old ID
                ' and full name. Because this sits inside the Try, an exception from
                ' ChangeLog.Save is caught below and the result is finalised with that exception.
                If hasChangeLog AndAlso Helpers.GeneralHelpers.IsNotEmpty(ExpenseData.Data) Then
                    Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLogHelper.ChangeText, TaxDependentExpenseIDOld, ExpenseData.Data.Rows(0).Field(Of String)(Fields.TAXDEPENDENTEXPENSEFULLNAME), TaxReturnID, TaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxDependentExpense, WebUID, Nothing, Nothing)
                End If

                ProcResult.Finalise(compositeUsername, startTick, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                ProcResult.Finalise(compositeUsername, startTick, Nothing, Nothing, ex, False)
            Catch ex As Exception
                ProcResult.Finalise(compositeUsername, startTick, Nothing, ex, Nothing, False)
            Finally

                ' Related caches are expired whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()

                connection?.CloseConn()
                connection.Dispose()
            End Try

            ' Holds the outcome set in the Try or the Catch blocks above.
            Return ProcResult
        Finally
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class

End Namespace
