' Reads, saves and deletes tax property expense rows through three stored procedures, using the
' database credentials given to the constructor. Get first drops expired entries from an in-memory
' collection of CacheItem objects and returns a matching entry, running usp_GetTaxPropertyExpense
' and caching its rows only when no entry matches. Save and Delete run their procedures and then
' call CacheExpiry helpers, and can write a change log by reading the current row through Get
' before the write and comparing it field by field. All three methods end at once when
' RENNONOR.IsRowSecurity is set and no WebUID is given. When a WebUID is given they look the user
' up first, and Save and Delete also require role and row permission before touching the database.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPropertyExpense

Public Class API

    ''' <summary>
    ''' Set once in the constructor; every OpenConn call in this class takes its Server, Database,
    ''' UserName and Password from here.
    ''' </summary>
    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' The cache behind Get. In this class entries are added only after a successful query in Get,
    ''' and removed only by Get's expiry sweep.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPropertyExpense"

#Region " Cache "

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry carries the id, so an absent id and a duplicated id
            ' both give False. Ids come from Date.Now.Ticks when Get caches a new query.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Only stores the credentials; no connection is opened until a method runs.
    ''' </summary>
    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Get "

    ''' <summary>
    ''' Returns a CacheItem whose MasterData holds the procedure's rows, passed through ApplyLinq
    ''' with the WebUID. Failures are reported through Finalise on the returned item rather than
    ''' thrown, so callers must check Success.
    ''' </summary>
    Public Function [Get](Optional TaxPropertyExpenseID As Int32? = Nothing,
                          Optional WebUID As Int32? = Nothing) As CacheItem

        ' Starts as an empty item. If a cached match is found below it is replaced, so a
        ' MasterData of Nothing later means the cache had no match.
        Dim search As New CacheItem(TaxPropertyExpenseID) With {
            .ProcName = "usp_GetTaxPropertyExpense",
            .RootName = "TaxPropertyExpense",
            .RootDisplayName = "TaxPropertyExpense"
        }

        Dim CurrentUserName As String = Nothing
        ' Updated before any check, so even a call refused for missing WebUID counts as activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' With row security on, a call without a WebUID is refused before any cache or
            ' database work; this is the only path where Finalise gets True as its last argument.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

                search.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return search

            Else

                If WebUID.HasValue Then

                    ' CurrentUserName stays Nothing when no WebUID is given, and every later
                    ' Finalise then receives Nothing.
                    Dim result = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)

                    If Not result.Success Then

                        search.Finalise(CurrentUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return search

                    End If

                    ' Reads the first row, so a successful user lookup is expected to return at
                    ' least one row.
                    CurrentUserName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                End If

                ' Remove all out of date items

                For n = 1 To CacheItemList.Count
                    ' The loop runs as many times as Count was at the start. Each pass takes one
                    ' item and puts it back only if it has not expired. With three entries of
                    ' which one has expired, there are three takes and two re-adds, leaving just
                    ' the two live ones.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Get the latest cache item

                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

                    ' Entries are visited latest-expiry first, so the first hit is the most
                    ' recently cached match. Both branches accept an item only when its id exactly
                    ' matches the requested one, whether or not it was capped at MaxRows.
                    If item.IsMaxRows Then

                        If Not GeneralHelpers.ExactMatch(item.TaxPropertyExpenseID, TaxPropertyExpenseID) Then

                            Continue For

                        End If

                        search = item
                        Exit For

                    Else

                        If GeneralHelpers.ExactMatch(item.TaxPropertyExpenseID, TaxPropertyExpenseID) Then

                            search = item
                            Exit For

                        End If

                    End If

                Next

                ' No cached entry matched, so the procedure is run and its result may be added to
                ' the cache.
                If search.MasterData Is Nothing Then

                    ' The current tick count becomes the entry's id, which is the key CacheExists
                    ' looks for.
                    search.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row cap are looked up per procedure from the
                    ' data layer, not fixed here.
                    search.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense)
                    search.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense)
                    search.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense)

                    Dim myConnection As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim resultDT As New DataTable

                    Dim startTime As Int64 = Date.Now.Ticks
                    ' Kept on the item for reporting; the command gets its parameters from
                    ' SQLParameters again below.
                    search.Parameters = search.SQLParameters

                    Try

                        ' Shown only on the query path, but hidden by the outer Finally on every
                        ' path.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying ConnectionError, so the
                        ' general Catch below reports it through Finalise.
                        If Not myConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(myConnection.ConnectionError)

                        cmd = New SqlCommand With {
                            .Connection = myConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = search.QueryTimeout,
                            .CommandText = search.ProcName
                        }

                        cmd.Parameters.AddRange(search.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        ' Suspends notifications, index upkeep and constraint checks while Fill
                        ' loads the rows, then restores them.
                        resultDT.BeginLoadData()
                        da.Fill(resultDT)
                        resultDT.EndLoadData()

                        ' Caps the rows. With MaxRows 500 and 730 rows returned, IsMaxRows is set
                        ' and the first 500 are kept. Exactly 500 rows are left alone and the flag
                        ' stays unset.
                        If resultDT.Rows.Count > search.MaxRows Then

                            search.IsMaxRows = True
                            resultDT = resultDT.AsEnumerable.Take(search.MaxRows).CopyToDataTable

                        End If

                        search.MasterData = resultDT

                        ' Cached before Finalise and only on this success path, so a failed query
                        ' never enters the cache.
                        CacheItemList.Add(search)
                        search.Finalise(CurrentUserName, startTime, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        ' SqlException goes in the fifth argument and any other exception in the
                        ' fourth, letting Finalise tell database errors from others.
                        search.Finalise(CurrentUserName, startTime, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        search.Finalise(CurrentUserName, startTime, Nothing, ex, Nothing, False)

                    Finally

                        ' Runs on success and failure alike, releasing the connection and the
                        ' adapter.
                        myConnection?.CloseConn()
                        myConnection.Dispose()
                        da.Dispose()

                    End Try

                    ' A failed query returns its error state unfiltered and skips the max-rows
                    ' handler and ApplyLinq.
                    If Not search.Success Then Return search

                End If

                ' Runs for both a freshly capped result and a capped entry taken from the cache.
                If search.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(search)

                Return search.ApplyLinq(WebUID)

            End If

        Finally

            ' Always hides the hourglass, including after early returns.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

#Region " Save "

    ''' <summary>
    ''' Inserts when TaxPropertyExpenseID is Nothing and updates when it has a value. ReturnValue on
    ''' the result carries the id the procedure writes back. ClientID is used only for the row
    ''' security check.
    ''' </summary>
    Public Function Save(TaxPropertyExpenseID As Int32?,
                         TaxPropertyID As Int32?,
                         ExpenseTypeID As Int32?,
                         OtherExpenseText As String,
                         CurrencyID As Int32?,
                         ExpenseAmt As Decimal?,
                         WebUID As Int32?,
                         Optional ClientID As Int32? = Nothing) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim CurrentUserName As String = Nothing
        ' True means update. It selects the change type written to the log and is passed to
        ' ChangeLogHelper.
        Dim Saving As Boolean = TaxPropertyExpenseID.HasValue
        ' The global default, which the user's own HASCHANGELOG flag replaces when a WebUID is
        ' given.
        Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' InputOutput, so the procedure can hand back the id on insert; the value is read
            ' after ExecuteNonQuery.
            params.Add(ParameterHelper.CreateParameter("TaxPropertyExpenseID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPropertyExpenseID))
            params.Add(ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID))
            params.Add(ParameterHelper.CreateParameter("ExpenseTypeID", SqlDbType.Int, ParameterDirection.Input, ExpenseTypeID))
            params.Add(ParameterHelper.CreateParameter("OtherExpenseText", SqlDbType.VarChar, ParameterDirection.Input, OtherExpenseText))
            params.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            params.Add(ParameterHelper.CreateParameter("ExpenseAmt", SqlDbType.Decimal, ParameterDirection.Input, ExpenseAmt))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim result As New ProcResult With {
                .ProcName = "usp_SaveTaxPropertyExpense",
                .RootName = "TaxPropertyExpense",
                .Parameters = params,
                .ProcType = ProcType.SAVE
            }

            ' The same refusal as in Get: row security without a WebUID ends the call before any
            ' check or write.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result

            Else

                If WebUID.HasValue Then

                    Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)

                    If Not userResult.Success Then

                        result.Finalise(CurrentUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result

                    End If

                    CurrentUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    HasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check on the user's role id. A successful call that returns no data
                    ' counts as no permission and refuses the save.
                    userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Int32)(DBUser_DALSecurity.Fields.USERROLEID))

                    If Not userResult.Success Then

                        result.Finalise(CurrentUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result

                    End If

                    If GeneralHelpers.IsEmpty(userResult.Data) Then

                        result.Finalise(CurrentUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result

                    End If

                    ' Row security for the given ClientID and user; again, empty data means the
                    ' save is refused.
                    userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                    If Not userResult.Success Then

                        result.Finalise(CurrentUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result

                    End If

                    If GeneralHelpers.IsEmpty(userResult.Data) Then

                        result.Finalise(CurrentUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result

                    End If

                End If

                ' Shown only once every permission check has passed.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim changeLog As New ChangeLogHelper(Saving, False, False)
                Dim oldData As CacheItem = Nothing
                Dim oldTaxReturnID As Int32? = Nothing
                Dim oldTaxReturnFullName As String = Nothing
                Dim oldTaxPropertyExpenseID As Int32? = Nothing
                Dim oldTaxPropertyID As Int32? = Nothing
                Dim oldExpenseTypeID As Int32? = Nothing
                Dim oldOtherExpenseText As String = Nothing
                Dim oldCurrencyID As Int32? = Nothing
                Dim oldExpenseAmt As Decimal? = Nothing

                ' Old values are read only when a change log is wanted. For an insert they all
                ' stay Nothing, so each Compare sees Nothing as the old value.
                If HasChangeLog Then

                    If Saving Then

                        ' Goes through this data layer's TaxPropertyExpense.Get, so the old row
                        ' may come from that instance's cache rather than a fresh query.
                        oldData = RENNONOR.DataLayer.TaxPropertyExpense.Get(TaxPropertyExpenseID, WebUID)

                        ' A failed read of the old row stops the save before anything is written.
                        If Not oldData.Success Then

                            result.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result

                        End If

                        ' If no row comes back, the old values stay Nothing and the comparison
                        ' proceeds as it would for an insert.
                        If GeneralHelpers.IsNotEmpty(oldData.Data) Then

                            oldTaxPropertyExpenseID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.TAXPROPERTYEXPENSEID)
                            oldTaxPropertyID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.TAXPROPERTYID)
                            oldExpenseTypeID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.EXPENSETYPEID)
                            oldOtherExpenseText = oldData.Data.Rows(0).Field(Of String)(Fields.OTHEREXPENSETEXT)
                            oldCurrencyID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.CURRENCYID)
                            oldExpenseAmt = oldData.Data.Rows(0).Field(Of Decimal?)(Fields.EXPENSEAMT)

                        End If

                    End If

                    changeLog.Compare(NameOf(TaxPropertyExpenseID), TaxPropertyExpenseID, oldTaxPropertyExpenseID, Nothing, Nothing, False)
                    ' Key fields pass both ids plus display text looked up in the related silos,
                    ' each lookup made only when that id has a value. SafeRows(0)? gives Nothing
                    ' when the lookup returns no row.
                    changeLog.Compare("Property", TaxPropertyID, oldTaxPropertyID, If(TaxPropertyID.HasValue, RENNONOR.DataLayer.TaxProperty.Get(TaxPropertyID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxProperty.Fields.PROPERTYSHORTADDRESS), Nothing), If(oldTaxPropertyID.HasValue, RENNONOR.DataLayer.TaxProperty.Get(oldTaxPropertyID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxProperty.Fields.PROPERTYSHORTADDRESS), Nothing), False)
                    changeLog.Compare("Expense Type", ExpenseTypeID, oldExpenseTypeID, If(ExpenseTypeID.HasValue, RENNONOR.DataLayer.ExpenseType.Get(ExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.ExpenseType.Fields.EXPENSETYPENAME), Nothing), If(oldExpenseTypeID.HasValue, RENNONOR.DataLayer.ExpenseType.Get(oldExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.ExpenseType.Fields.EXPENSETYPENAME), Nothing), False)
                    changeLog.Compare("Other Expense Type", OtherExpenseText, oldOtherExpenseText, Nothing, Nothing, False)
                    changeLog.Compare("Currency", CurrencyID, oldCurrencyID, If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing), If(oldCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(oldCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
                    changeLog.Compare("Expense Amt", ExpenseAmt, oldExpenseAmt, Nothing, Nothing, False)

                End If

                Dim myConnection As New Connection

                Dim startTime As Int64 = Date.Now.Ticks

                Try

                    ' Open failures turn into exceptions and go to the general Catch, as in Get.
                    If Not myConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(myConnection.ConnectionError)

                    Dim cmd As New SqlCommand With {
                        .Connection = myConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxPropertyExpense),
                        .CommandText = result.ProcName
                    }

                    cmd.Parameters.AddRange(params.ToArray)

                    cmd.ExecuteNonQuery()

                    ' Even after the procedure runs, a DBNull output id is turned into an
                    ' exception, so the save is reported as failed.
                    If cmd.Parameters("@TaxPropertyExpenseID").Value Is DBNull.Value Then

                        Throw New Exception("No value was returned for TaxPropertyExpenseID")

                    Else

                        result.ReturnValue = cmd.Parameters("@TaxPropertyExpenseID").Value

                    End If

                    ' Records cache expiry for this procedure in the database only when not
                    ' running as web.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxPropertyExpense)

                    result.Finalise(CurrentUserName, startTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    result.Finalise(CurrentUserName, startTime, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    result.Finalise(CurrentUserName, startTime, Nothing, ex, Nothing, False)

                Finally

                    ' Related cache expires whether or not the save succeeded. The change log that
                    ' follows is written only after a successful save that actually changed
                    ' something.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' Save change log

                    If HasChangeLog AndAlso result.Success AndAlso changeLog.HasChanges Then

                        ' Rereads the saved row by the returned id to get its tax return and full
                        ' name. The change type is 2 for an update and 1 for an insert.
                        Dim newData = RENNONOR.DataLayer.TaxPropertyExpense.Get(result.ReturnValue, WebUID)

                        oldTaxReturnID = newData.Data.SafeRows(0)?.Field(Of Int32?)(Fields.TAXRETURNID)

                        If oldTaxReturnID.HasValue Then oldTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(oldTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)

                        RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                          If(Saving, 2, 1),
                                                          changeLog.ChangeText,
                                                          result.ReturnValue,
                                                          newData.Data.SafeRows(0)?.Field(Of String)(Fields.PROPERTYEXPENSEFULLNAME),
                                                          oldTaxReturnID,
                                                          oldTaxReturnFullName,
                                                          Constants.Enums.DBChangeLogKey.TaxPropertyExpense,
                                                          WebUID,
                                                          Nothing,
                                                          Nothing)

                    End If

                    ' The connection is closed only after the change log work in this Finally.
                    myConnection?.CloseConn()
                    myConnection.Dispose()

                End Try

                ' Reached on success and failure alike; the outcome is carried in the result's
                ' state set by Finalise.
                Return result

            End If

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

#Region " Delete "

    ''' <summary>
    ''' Runs the same user, role and row checks as Save. When a change log is wanted, the row is
    ''' read before the delete, because it can no longer be read afterwards.
    ''' </summary>
    Public Function Delete(TaxPropertyExpenseID As Int32?,
                           Optional WebUID As Int32? = Nothing,
                           Optional ClientID As Int32? = Nothing) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim CurrentUserName As String = Nothing
        Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Input only; the delete returns no id.
            params.Add(ParameterHelper.CreateParameter("TaxPropertyExpenseID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyExpenseID))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim result As New ProcResult With {
                .ProcName = "usp_DeleteTaxPropertyExpense",
                .RootName = "TaxPropertyExpense",
                .Parameters = params,
                .ProcType = ProcType.DELETE
            }

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result

            Else

                If WebUID.HasValue Then

                    Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)

                    If Not userResult.Success Then

                        result.Finalise(CurrentUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result

                    End If

                    CurrentUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    HasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Int32)(DBUser_DALSecurity.Fields.USERROLEID))

                    If Not userResult.Success Then

                        result.Finalise(CurrentUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result

                    End If

                    If GeneralHelpers.IsEmpty(userResult.Data) Then

                        result.Finalise(CurrentUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result

                    End If

                    userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                    If Not userResult.Success Then

                        result.Finalise(CurrentUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result

                    End If

                    If GeneralHelpers.IsEmpty(userResult.Data) Then

                        result.Finalise(CurrentUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result

                    End If

                End If

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The flags passed differ from Save's, and every Compare below pairs Nothing as
                ' the new value with the old one.
                Dim changeLog As New ChangeLogHelper(False, True, False)
                Dim oldData As CacheItem = Nothing
                Dim oldTaxReturnID As Int32? = Nothing
                Dim oldTaxReturnFullName As String = Nothing
                Dim oldTaxPropertyExpenseID As Int32? = Nothing
                Dim oldTaxPropertyID As Int32? = Nothing
                Dim oldExpenseTypeID As Int32? = Nothing
                Dim oldOtherExpenseText As String = Nothing
                Dim oldCurrencyID As Int32? = Nothing
                Dim oldExpenseAmt As Decimal? = Nothing

                If HasChangeLog Then

                    ' Read before the delete. A failed read stops the delete before anything is
                    ' removed.
                    oldData = RENNONOR.DataLayer.TaxPropertyExpense.Get(TaxPropertyExpenseID, WebUID)

                    If Not oldData.Success Then

                        result.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result

                    End If

                    ' Taken from the old row now, since the row is gone once the procedure runs.
                    oldTaxReturnID = oldData.Data.SafeRows(0)?.Field(Of Int32?)(Fields.TAXRETURNID)

                    If oldTaxReturnID.HasValue Then oldTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(oldTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)

                    If GeneralHelpers.IsNotEmpty(oldData.Data) Then

                        oldTaxPropertyExpenseID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.TAXPROPERTYEXPENSEID)
                        oldTaxPropertyID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.TAXPROPERTYID)
                        oldExpenseTypeID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.EXPENSETYPEID)
                        oldOtherExpenseText = oldData.Data.Rows(0).Field(Of String)(Fields.OTHEREXPENSETEXT)
                        oldCurrencyID = oldData.Data.Rows(0).Field(Of Int32?)(Fields.CURRENCYID)
                        oldExpenseAmt = oldData.Data.Rows(0).Field(Of Decimal?)(Fields.EXPENSEAMT)

                        ' Comparisons are made only when the old row was found; otherwise the
                        ' change text stays empty and no log is written below.
                        changeLog.Compare(NameOf(TaxPropertyExpenseID), Nothing, oldTaxPropertyExpenseID, Nothing, Nothing, False)
                        changeLog.Compare("Property", Nothing, oldTaxPropertyID, Nothing, If(oldTaxPropertyID.HasValue, RENNONOR.DataLayer.TaxProperty.Get(oldTaxPropertyID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxProperty.Fields.PROPERTYSHORTADDRESS), Nothing), False)
                        changeLog.Compare("Expense Type", Nothing, oldExpenseTypeID, Nothing, If(oldExpenseTypeID.HasValue, RENNONOR.DataLayer.ExpenseType.Get(oldExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.ExpenseType.Fields.EXPENSETYPENAME), Nothing), False)
                        changeLog.Compare("Other Expense Type", Nothing, oldOtherExpenseText, Nothing, Nothing, False)
                        changeLog.Compare("Currency", Nothing, oldCurrencyID, Nothing, If(oldCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(oldCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
                        changeLog.Compare("Expense Amt", Nothing, oldExpenseAmt, Nothing, Nothing, False)

                    End If

                End If

                Dim myConnection As New Connection

                Dim startTime As Int64 = Date.Now.Ticks

                Try

                    If Not myConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(myConnection.ConnectionError)

                    Dim cmd As New SqlCommand With {
                        .Connection = myConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxPropertyExpense),
                        .CommandText = result.ProcName
                    }

                    ' Parameters built at the start of the method are attached only here, once the
                    ' checks and old-row read are done.
                    cmd.Parameters.AddRange(params.ToArray)

                    cmd.ExecuteNonQuery()

                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxPropertyExpense)

                    ' Save change log

                    If HasChangeLog AndAlso GeneralHelpers.IsNotEmpty(oldData.Data) Then

                        ' Unlike Save, the log is written inside the Try after the delete, so an
                        ' error here is reported as a failed delete even though the row is already
                        ' gone. AndAlso skips oldData when no change log was prepared.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                           Constants.Enums.ChangeLogType.D,
                                                           changeLog.ChangeText,
                                                           oldTaxPropertyExpenseID,
                                                           oldData.Data.Rows(0).Field(Of String)(Fields.PROPERTYEXPENSEFULLNAME),
                                                           oldTaxReturnID,
                                                           oldTaxReturnFullName,
                                                           Constants.Enums.DBChangeLogKey.TaxPropertyExpense,
                                                           WebUID,
                                                           Nothing,
                                                           Nothing)

                    End If

                    ' Success is recorded only after both the delete and any change log write have
                    ' completed.
                    result.Finalise(CurrentUserName, startTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    result.Finalise(CurrentUserName, startTime, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    result.Finalise(CurrentUserName, startTime, Nothing, ex, Nothing, False)

                Finally

                    ' Related cache expires on every path, then the connection is closed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    myConnection?.CloseConn()
                    myConnection.Dispose()

                End Try

                Return result

            End If

        Finally

            ' Hides the hourglass on every exit, including the early refusals.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class

End Namespace
