' Reads, saves and deletes tax-expense records through the usp_GetTaxExpense, usp_SaveTaxExpense
' and usp_DeleteTaxExpense stored procedures, using credentials held from construction. Get, Save
' and Delete each follow the same path: stamp the activity time, refuse calls without a WebUID
' when row security is on, resolve the current user, then open a connection and run the procedure.
' Reads are served from an in-memory cache list shared by every Get call on the instance, and a
' result is added to it only after a successful load. Save and Delete also check role and row
' security, and build change-log text by comparing new values with the stored record. They expire
' related caches whether or not the call succeeds. Every outcome, success or error, is recorded on
' the returned object through Finalise.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Silos.ChangeLog
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxExpense

  ' If you add/delete any database fields, stored procedures, or queries to this module you must be sure to compare your module against the original template, ensuring you make the same change EXCEPT when needed.

  Public Class API

    ''' <summary>
    ''' Supplied once at construction and passed to OpenConn for every connection that Get, Save and
    ''' Delete open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Shared cache of loaded results, filled only by Get after a successful database read. The
    ''' BlockingCollection lets the eviction loop in Get take and re-add items while other callers
    ''' use the same instance.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxExpense"      ' Setting this for new modules can cause problems, particularly if we are calling a table valued function as the cache name can be already used so we reset on server reboot resulting in unexpected results

    ''' <summary>
    ''' Looks up a cached item by its CacheItemID, which Get sets from Date.Now.Ticks. It is True
    ''' only when exactly one item matches, so it is False both when no item matches and when two
    ''' items share the same ID.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Returns cached data for the requested TaxExpenseID when a matching cache entry exists, and
    ''' otherwise loads it from the database and caches it. Either way the shared MasterData is
    ''' passed through ApplyLinq(WebUID) to shape the returned result for this request.
    ''' </summary>
    Public Function [Get](Optional TaxExpenseID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem
      ' A fresh item that is replaced by a cache hit further down. Its MasterData being Nothing
      ' afterwards is the signal that no hit was found and the database must be queried.
      Dim result As New CacheItem(TaxExpenseID)

      result.ProcName = "usp_GetTaxExpense"
      result.RootName = "TaxExpense"
      result.RootDisplayName = "TaxExpense"

      Dim currentUser As String = Nothing

      ' Stamped before any checks, so a call still counts as activity when it is rejected or
      ' fails.
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Rejects the call before any cache or database access. The outer Finally still invokes
        ' HideDALHourGlass on this early return.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' A WebUID is required when row securty is on
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        ElseIf WebUID IsNot Nothing Then
          ' Show the current user in cache
          Dim dbRes As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' A failed user lookup ends the call and passes on that lookup's extended error message.
          If Not dbRes.Success Then
            result.Finalise(currentUser, Nothing, dbRes.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          ' currentUser is later handed to every Finalise call, so log records show who made the
          ' request.
          currentUser = dbRes.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' Evict any expired cache items
        For n = 1 To CacheItemList.Count
          ' The loop runs once per item counted at the start, taking one item per pass and putting
          ' it back only if it has not yet expired. For example, with three items of which one has
          ' expired, two items remain after three passes.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Search the cache to see if we already have this
        For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
          ' Items are visited newest-expiry first, so the freshest matching entry is the one
          ' returned.
          If item.IsMaxRows Then
            ' It's also a match if this item has the potential of returning more rows than what has been requested
            If GeneralHelpers.ExactMatch(item.TaxExpenseID, TaxExpenseID) Then
              result = item
              Exit For
            End If
          ElseIf GeneralHelpers.ExactMatch(item.TaxExpenseID, TaxExpenseID) Then
            result = item
            Exit For
          End If
        Next

        ' Proceed to the database if we don't already have it
        If result.MasterData Is Nothing Then
          ' This ID is the value CacheExists searches for.
          result.CacheItemID = Date.Now.Ticks
          ' The query timeout, cache lifetime and row cap are looked up per procedure, so they can
          ' be tuned without changing this code.
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxExpense)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxExpense)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxExpense)

          Dim dbConnection As New Connection()
          Dim dbCommand As SqlClient.SqlCommand
          Dim sqlAdapter = New SqlClient.SqlDataAdapter()
          Dim dataTable As New DataTable()
          Dim timeStart As Long = Date.Now.Ticks

          ' We do this here so the correct parameters are shown in the log records
          result.Parameters = result.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' OpenConn reports failure by returning False. It is turned into an exception so that
            ' the generic Catch records it through Finalise like any other error.
            If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(dbConnection.ConnectionError)
            End If

            dbCommand = New SqlClient.SqlCommand With {
              .Connection = dbConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = result.QueryTimeout,
              .CommandText = result.ProcName
            }
            ' The command parameters come from the CacheItem that was built around the requested
            ' TaxExpenseID.
            dbCommand.Parameters.AddRange(result.SQLParameters.ToArray)

            sqlAdapter.SelectCommand = dbCommand

            ' Load results
            dataTable.BeginLoadData()
            ' BeginLoadData and EndLoadData around Fill suspend the DataTable's notifications and
            ' constraint checks while rows are loaded.
            sqlAdapter.Fill(dataTable)
            dataTable.EndLoadData()

            ' See if we have more rows than the max rows
            If dataTable.Rows.Count > result.MaxRows Then
              ' For example, with MaxRows 500 and 620 rows returned, the flag is set and only the
              ' first 500 rows are kept. If the row cap were 0 while rows came back, Take(0) would
              ' yield an empty sequence, CopyToDataTable would throw, and the generic Catch would
              ' record the error.
              result.IsMaxRows = True
              dataTable = dataTable.AsEnumerable.Take(result.MaxRows).CopyToDataTable
            End If

            ' We've got our data
            result.MasterData = dataTable
            ' Only a successful load reaches this line, so failed queries are never cached and the
            ' next call retries the database.
            CacheItemList.Add(result)
            result.Finalise(currentUser, timeStart, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlClient.SqlException
            ' SqlException and other exceptions go into different Finalise arguments, which keeps
            ' the two kinds of failure distinguishable on the result.
            result.Finalise(currentUser, timeStart, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            result.Finalise(currentUser, timeStart, Nothing, ex, Nothing, False)
          Finally
            ' Runs on both success and failure, so the connection and adapter are released before
            ' the success check below.
            If dbConnection IsNot Nothing Then dbConnection.CloseConn()
            dbConnection.Dispose()
            sqlAdapter.Dispose()
          End Try

          ' If we failed don't bother with the bedding stuff below
          If Not result.Success Then Return result
        End If

        ' We have MasterData now so all we do is make the results specific to this particular request

        If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

        ' The cached item is shared between callers, so the per-request shaping is applied here on
        ' every return, whether the data came from the cache or was just loaded.
        Return result.ApplyLinq(WebUID)

      Finally
        ' Runs on every exit, including the early returns before ShowDALHourGlass was ever
        ' invoked.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Inserts a record when TaxExpenseID is Nothing and updates it otherwise. On success,
    ''' ReturnValue holds the ID that the procedure reports back.
    ''' </summary>
    Public Function Save(TaxExpenseID As Integer?,
                         TaxReturnID As Integer?,
                         ExpenseCategoryID As Integer?,
                         ExpenseTypeID As Integer?,
                         OtherExpenseText As String,
                         CurrencyID As Integer?,
                         ExpenseAmt As Decimal?,
                         Optional WebUID As Integer? = Nothing,
                         Optional ClientID As Integer? = Nothing) As ProcResult
      Dim parameters As New List(Of SqlClient.SqlParameter)

      Dim currentUser As String = Nothing
      ' Chooses the change-log comparison mode and the change-log action code passed to
      ' ChangeLog.Save after the write.
      Dim isUpdate As Boolean = TaxExpenseID IsNot Nothing
      ' This is the global default. When a WebUID is given, it is replaced by that user's own
      ' HASCHANGELOG flag.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' We set each paramaeter and add to the list
        parameters.Add(ParameterHelper.CreateParameter("TaxExpenseID", SqlDbType.Int, ParameterDirection.InputOutput, TaxExpenseID))
        parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        parameters.Add(ParameterHelper.CreateParameter("ExpenseCategoryID", SqlDbType.Int, ParameterDirection.Input, ExpenseCategoryID))
        parameters.Add(ParameterHelper.CreateParameter("ExpenseTypeID", SqlDbType.Int, ParameterDirection.Input, ExpenseTypeID))
        parameters.Add(ParameterHelper.CreateParameter("OtherExpenseText", SqlDbType.VarChar, ParameterDirection.Input, OtherExpenseText))
        parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
        parameters.Add(ParameterHelper.CreateParameter("ExpenseAmt", SqlDbType.Decimal, ParameterDirection.Input, ExpenseAmt))
        parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' The parameter list is attached to the result before the security checks, so even an
        ' early rejection carries the parameters that were requested.
        Dim result As New ProcResult With {
          .ProcName = "usp_SaveTaxExpense",
          .RootName = "TaxExpense",
          .Parameters = parameters,
          .ProcType = ProcType.SAVE
        }

        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' A WebUID is required when row securty is on
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        ElseIf WebUID IsNot Nothing Then
          ' Show the current user in cache
          Dim dbRes As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not dbRes.Success Then
            result.Finalise(currentUser, Nothing, dbRes.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          currentUser = dbRes.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' The user's own flag overrides the global change-log setting for this call.
          hasChangeLog = dbRes.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
          ' Check role security
          dbRes = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbRes.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not dbRes.Success Then
            result.Finalise(currentUser, Nothing, dbRes.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          ElseIf GeneralHelpers.IsEmpty(dbRes.Data) Then
            result.Finalise(currentUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If
          ' Check row security
          dbRes = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not dbRes.Success Then
            result.Finalise(currentUser, Nothing, dbRes.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          ElseIf GeneralHelpers.IsEmpty(dbRes.Data) Then
            result.Finalise(currentUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If
        End If

        ' The hourglass is shown only once all the rejections above are behind it.
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim changeLogHelper As New ChangeLogHelper(isUpdate, False, False)

        Dim rec As CacheItem = Nothing
        Dim current_TaxExpenseID As Integer? = Nothing
        Dim current_TaxReturnID As Integer? = Nothing
        Dim current_ExpenseCategoryID As Integer? = Nothing
        Dim current_ExpenseTypeID As Integer? = Nothing
        Dim current_OtherExpenseText As String = Nothing
        Dim current_CurrencyID As Integer? = Nothing
        Dim current_ExpenseAmt As Decimal? = Nothing
        ' To make a  reliable comparison with the current rec, we need to convert back to the display values for any ID fields
        If hasChangeLog Then
          If isUpdate Then
            ' Loads the stored record so that old and new values can be compared before the write
            ' overwrites them.
            rec = RENNONOR.DataLayer.TaxExpense.Get(TaxExpenseID, WebUID)
            ' If the current record cannot be read, the save is abandoned before anything is
            ' written.
            If Not rec.Success Then result.Finalise(Nothing, Nothing, rec.ExtendedErrorMessage, Nothing, Nothing, False) : Return result
            ' When no stored row is found, every current value stays Nothing, so each supplied
            ' field is compared against Nothing.
            If GeneralHelpers.IsNotEmpty(rec.Data) Then
              current_TaxExpenseID = rec.Data.Rows(0).Field(Of Integer?)(Fields.TAXEXPENSEID)
              current_TaxReturnID = rec.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
              current_ExpenseCategoryID = rec.Data.Rows(0).Field(Of Integer?)(Fields.EXPENSECATEGORYID)
              current_ExpenseTypeID = rec.Data.Rows(0).Field(Of Integer?)(Fields.EXPENSETYPEID)
              current_OtherExpenseText = rec.Data.Rows(0).Field(Of String)(Fields.OTHEREXPENSETEXT)
              current_CurrencyID = rec.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
              current_ExpenseAmt = rec.Data.Rows(0).Field(Of Decimal?)(Fields.EXPENSEAMT)
            End If
          End If
          changeLogHelper.Compare("TaxExpenseID", TaxExpenseID, current_TaxExpenseID, Nothing, Nothing, False)
          changeLogHelper.Compare("TaxReturnID", TaxReturnID, current_TaxReturnID, Nothing, Nothing, False)
          ' Each side's ID is resolved to its display name, and a Nothing ID skips the lookup.
          ' SafeRows(0)?. gives Nothing when the lookup returns no row. For example, a category
          ' change from one ID to another logs both category names, not just the raw numbers.
          changeLogHelper.Compare("Expense Category", ExpenseCategoryID, current_ExpenseCategoryID, If(ExpenseCategoryID Is Nothing, Nothing, RENNONOR.DataLayer.ExpenseCategory.Get(ExpenseCategoryID).Data.SafeRows(0)?.Field(Of String)(ExpenseCategory.Fields.EXPENSECATEGORYNAME)), If(current_ExpenseCategoryID Is Nothing, Nothing, RENNONOR.DataLayer.ExpenseCategory.Get(current_ExpenseCategoryID).Data.SafeRows(0)?.Field(Of String)(ExpenseCategory.Fields.EXPENSECATEGORYNAME)), False)
          changeLogHelper.Compare("Expense Type", ExpenseTypeID, current_ExpenseTypeID, If(ExpenseTypeID Is Nothing, Nothing, RENNONOR.DataLayer.ExpenseType.Get(ExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(ExpenseType.Fields.EXPENSETYPENAME)), If(current_ExpenseTypeID Is Nothing, Nothing, RENNONOR.DataLayer.ExpenseType.Get(current_ExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(ExpenseType.Fields.EXPENSETYPENAME)), False)
          changeLogHelper.Compare("Other Expense Type", OtherExpenseText, current_OtherExpenseText, Nothing, Nothing, False)
          ' Currencies are shown in the log by their currency code.
          changeLogHelper.Compare("Currency", CurrencyID, current_CurrencyID, If(CurrencyID Is Nothing, Nothing, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)), If(current_CurrencyID Is Nothing, Nothing, RENNONOR.DataLayer.Currency.Get(current_CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)), False)
          changeLogHelper.Compare("Expense Amt", ExpenseAmt, current_ExpenseAmt, Nothing, Nothing, False)
        End If

        ' Proceed to the database
        Dim dbConnection As New Connection()
        Dim dbCommand As SqlClient.SqlCommand
        Dim timeStart As Long = Date.Now.Ticks
        Try
          If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbConnection.ConnectionError)
          End If

          dbCommand = New SqlClient.SqlCommand With {
            .Connection = dbConnection.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxExpense),
            .CommandText = result.ProcName
          }
          dbCommand.Parameters.AddRange(parameters.ToArray)
          dbCommand.ExecuteNonQuery()
          ' A DBNull output is raised as an error, so a successful result always carries a
          ' ReturnValue.
          If dbCommand.Parameters("@TaxExpenseID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxExpenseID")
          Else
            result.ReturnValue = dbCommand.Parameters("@TaxExpenseID").Value
          End If
          ' Records an expiry entry for the save procedure only when not running as web.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxExpense)
          End If
          ' We've got our data
          result.Finalise(currentUser, timeStart, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlClient.SqlException
          result.Finalise(currentUser, timeStart, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          result.Finalise(currentUser, timeStart, Nothing, ex, Nothing, False)
        Finally
          ' In the Finally block, so related caches are expired even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          ' A log entry is written only when change logging is on, the save succeeded, and the
          ' comparison found at least one difference.
          If hasChangeLog AndAlso result.Success AndAlso changeLogHelper.HasChanges Then
            ' Re-reads the record by ReturnValue, which on an insert is the newly created ID, to
            ' get the expense type name and tax return for the log entry.
            Dim saved_Rec As CacheItem = RENNONOR.DataLayer.TaxExpense.Get(result.ReturnValue, WebUID)

            Dim current_TaxReturn_FullName As String = Nothing
            current_TaxReturnID = saved_Rec.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
            If current_TaxReturnID IsNot Nothing Then
              current_TaxReturn_FullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(current_TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
            End If

            ' The action code is 2 for an update and 1 for an insert.
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changeLogHelper.ChangeText, result.ReturnValue, saved_Rec.Data.SafeRows(0)?.Field(Of String)(Fields.EXPENSETYPENAME), current_TaxReturnID, current_TaxReturn_FullName, Constants.Enums.DBChangeLogKey.TaxExpense, WebUID, Nothing, Nothing)
          End If

          ' The connection is closed only after the change-log work above has finished.
          If dbConnection IsNot Nothing Then dbConnection.CloseConn()
          dbConnection.Dispose()
        End Try

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Deletes one tax-expense record behind the same WebUID, role and row security checks as Save.
    ''' When change logging is on, it records the record's last values before removing it.
    ''' </summary>
    Public Function Delete(TaxExpenseID As Integer?,
                           Optional WebUID As Integer? = Nothing,
                           Optional ClientID As Integer? = Nothing) As ProcResult
      Dim parameters As New List(Of SqlClient.SqlParameter)

      Dim currentUser As String = Nothing
      ' As in Save, this global default is replaced by the user's HASCHANGELOG flag when a WebUID
      ' is given.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' We set each paramaeter and add to the list
        parameters.Add(ParameterHelper.CreateParameter("TaxExpenseID", SqlDbType.Int, ParameterDirection.Input, TaxExpenseID))
        parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        Dim result As New ProcResult With {
          .ProcName = "usp_DeleteTaxExpense",
          .RootName = "TaxExpense",
          .Parameters = parameters,
          .ProcType = ProcType.DELETE
        }

        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' A WebUID is required when row securty is on
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        ElseIf WebUID IsNot Nothing Then
          ' Show the current user in cache
          Dim dbRes As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not dbRes.Success Then
            result.Finalise(currentUser, Nothing, dbRes.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          currentUser = dbRes.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          hasChangeLog = dbRes.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
          ' Check role security
          dbRes = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbRes.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not dbRes.Success Then
            result.Finalise(currentUser, Nothing, dbRes.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          ElseIf GeneralHelpers.IsEmpty(dbRes.Data) Then
            result.Finalise(currentUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If
          ' Check row security
          dbRes = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not dbRes.Success Then
            result.Finalise(currentUser, Nothing, dbRes.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          ElseIf GeneralHelpers.IsEmpty(dbRes.Data) Then
            result.Finalise(currentUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If
        End If

        RENNONOR.ShowDALHourGlass?.Invoke()

        ' Built with different constructor flags from Save's, and every comparison below passes
        ' Nothing as the new value.
        Dim changeLogHelper As New ChangeLogHelper(False, True, False)

        ' To make a reliable comparison with the current rec, we need to convert back to the display values for any ID fields
        Dim rec As CacheItem = Nothing
        Dim current_TaxExpenseID As Integer? = Nothing
        Dim current_TaxReturnID As Integer? = Nothing
        Dim current_TaxReturn_FullName As String = Nothing
        If hasChangeLog Then
          ' The record must be read before the delete procedure runs, because the row no longer
          ' exists afterwards.
          rec = RENNONOR.DataLayer.TaxExpense.Get(TaxExpenseID, WebUID)
          If Not rec.Success Then result.Finalise(Nothing, Nothing, rec.ExtendedErrorMessage, Nothing, Nothing, False) : Return result
          ' SafeRows tolerates a missing row. The tax return's full name is looked up only when a
          ' tax return ID was found.
          current_TaxReturnID = rec.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
          If current_TaxReturnID IsNot Nothing Then current_TaxReturn_FullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(current_TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
          If GeneralHelpers.IsNotEmpty(rec.Data) Then
            current_TaxExpenseID = rec.Data.Rows(0).Field(Of Integer?)(Fields.TAXEXPENSEID)
            Dim rec_TaxReturnID As Integer? = rec.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
            Dim current_ExpenseCategoryID As Integer? = rec.Data.Rows(0).Field(Of Integer?)(Fields.EXPENSECATEGORYID)
            Dim current_ExpenseTypeID As Integer? = rec.Data.Rows(0).Field(Of Integer?)(Fields.EXPENSETYPEID)
            Dim current_OtherExpenseText As String = rec.Data.Rows(0).Field(Of String)(Fields.OTHEREXPENSETEXT)
            Dim current_CurrencyID As Integer? = rec.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
            Dim current_ExpenseAmt As Decimal? = rec.Data.Rows(0).Field(Of Decimal?)(Fields.EXPENSEAMT)
            ' Each stored field is compared against Nothing, so the change text lists the values
            ' being removed.
            changeLogHelper.Compare("TaxExpenseID", Nothing, current_TaxExpenseID, Nothing, Nothing, False)
            changeLogHelper.Compare("TaxReturnID", Nothing, rec_TaxReturnID, Nothing, Nothing, False)
            changeLogHelper.Compare("Expense Category", Nothing, current_ExpenseCategoryID, Nothing, If(current_ExpenseCategoryID Is Nothing, Nothing, RENNONOR.DataLayer.ExpenseCategory.Get(current_ExpenseCategoryID).Data.SafeRows(0)?.Field(Of String)(ExpenseCategory.Fields.EXPENSECATEGORYNAME)), False)
            changeLogHelper.Compare("Expense Type", Nothing, current_ExpenseTypeID, Nothing, If(current_ExpenseTypeID Is Nothing, Nothing, RENNONOR.DataLayer.ExpenseType.Get(current_ExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(ExpenseType.Fields.EXPENSETYPENAME)), False)
            changeLogHelper.Compare("Other Expense Type", Nothing, current_OtherExpenseText, Nothing, Nothing, False)
            changeLogHelper.Compare("Currency", Nothing, current_CurrencyID, Nothing, If(current_CurrencyID Is Nothing, Nothing, RENNONOR.DataLayer.Currency.Get(current_CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)), False)
            changeLogHelper.Compare("Expense Amt", Nothing, current_ExpenseAmt, Nothing, Nothing, False)
          End If
        End If

        ' Proceed to the database
        Dim dbConnection As New Connection()
        Dim timeStart As Long = Date.Now.Ticks
        Try
          If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbConnection.ConnectionError)
          End If

          Dim dbCommand As New SqlClient.SqlCommand With {
            .Connection = dbConnection.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxExpense),
            .CommandText = result.ProcName
          }
          dbCommand.Parameters.AddRange(parameters.ToArray)
          ' No output is checked here. Success means only that the procedure raised no error.
          dbCommand.ExecuteNonQuery()
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxExpense)
          End If

          ' Unlike Save, the log entry is written inside the Try, straight after the delete
          ' procedure, and only when a stored row was found beforehand. An exception here falls
          ' into the same Catch blocks as the delete itself.
          If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(rec.Data) Then RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLogHelper.ChangeText, current_TaxExpenseID, rec.Data.Rows(0).Field(Of String)(Fields.EXPENSETYPENAME), current_TaxReturnID, current_TaxReturn_FullName, Constants.Enums.DBChangeLogKey.TaxExpense, WebUID, Nothing, Nothing)

          ' We've got our data
          result.Finalise(currentUser, timeStart, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlClient.SqlException
          result.Finalise(currentUser, timeStart, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          result.Finalise(currentUser, timeStart, Nothing, ex, Nothing, False)
        Finally
          ' In the Finally block, so delete-related caches are expired whether or not the delete
          ' succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()

          If dbConnection IsNot Nothing Then dbConnection.CloseConn()
          dbConnection.Dispose()
        End Try

        Return result

      Finally
        ' Hides the hourglass on every exit path, including the early security rejections.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
