' Reads and deletes tax self-employment expense rows through stored procedures, keeping fetched
' results in an in-memory, time-limited cache. Get checks the caller's user record, drops expired
' cache entries, reuses a matching cached item or runs usp_GetTaxSelfEmploymentExpense, caps the
' rows, caches the result and returns what ApplyLinq gives back. Delete runs role and row security
' checks, reads the current row first so the change log can record the deleted values, runs
' usp_DeleteTaxSelfEmploymentExpense, then clears this and related silos' caches through
' CacheExpiry. Both methods hide the hourglass in an outer Finally, so that runs on every exit,
' early returns included.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmploymentExpense

Public Class API
 ''' <summary>
 ''' Supplies server, database and login for each OpenConn in Get and Delete.
 ''' </summary>
 Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Shared cache for Get; CacheExpiry.ExpireDeleteRelatedCache empties it after every delete,
  ''' successful or not.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxSelfEmploymentExpense"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' True only when exactly one cached item has this ID: with none, or with two items both holding
  ''' ID 7, the count is not 1 and the result is False.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return _
        CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get]( _
    Optional TaxSelfEmploymentExpenseID As Integer? = Nothing, _
    Optional WebUID As Integer? = Nothing) As CacheItem

'-begin-header-  Do not put user code after this line
    Const PROCNAME As String = "usp_GetTaxSelfEmploymentExpense"

    ' Starts as a miss holding the requested ID; its SQLParameters drive the fetch, and a cache
    ' hit below replaces this object entirely.
    Dim cache As New CacheItem(TaxSelfEmploymentExpenseID)
    cache.ProcName = PROCNAME
    cache.RootName = "TaxSelfEmploymentExpense"
    cache.RootDisplayName = "TaxSelfEmploymentExpense"

    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      '-begin-rowsecurity-section-
      If RENNONOR.IsRowSecurity Then
        ' Under row security a call without WebUID is finalised at once and returned without
        ' touching the cache or database.
        If Not WebUID.HasValue Then
          cache.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return cache
        End If
      End If
      If WebUID.HasValue Then
        Dim webUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not webUser.Success Then
          cache.Finalise(webUserName, Nothing, webUser.ExtendedErrorMessage, Nothing, Nothing, False)
          Return cache
        End If
        ' The composite user name read from the first row is passed to every Finalise call that
        ' follows.
        webUserName = webUser.Data.Rows(0).Field(Of String)(Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If
      '-end-rowsecurity-section-

      '-begin-cache-expiry-section-
      For n = 1 To CacheItemList.Count
        ' Takes each item once, Count times, and re-adds only unexpired ones, so expired entries
        ' fall out of the collection.
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' Latest-expiring items are tried first; in both branches the first item for which
      ' ExactMatch holds against the requested ID is reused.
      For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
        If item.IsMaxRows Then
          '-if cached data was fetched with max rows, then detect an exact match
          If ExactMatch(item.TaxSelfEmploymentExpenseID, TaxSelfEmploymentExpenseID) Then
            cache = item
            Exit For
          End If
        Else
          '-else if this match is max rows then assume the cached data contains all required data
          If ExactMatch(item.TaxSelfEmploymentExpenseID, TaxSelfEmploymentExpenseID) Then
            cache = item
            Exit For
          End If
        End If
      Next
      ' A hit carries the MasterData it was stored with, so Nothing here means no cached item
      ' matched and the database must be queried.
      If cache.MasterData Is Nothing Then
        '-not found in cache -- will fetch with filter critieria and add to cache
        cache.CacheItemID = Date.Now.Ticks
        cache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense)
        cache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense)
        cache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense)
        Dim dbConn As New Connection
        Dim sqlCmd As SqlCommand
        Dim sqlAdapter As New SqlDataAdapter
        Dim sqlDataTable As New DataTable
        ' Start time in ticks, handed to Finalise on every outcome.
        Dim timer As Long = Date.Now.Ticks
        cache.Parameters = cache.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke

          If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _
                 _appDbCredentials.Password) Then
            Throw New Exception(dbConn.ConnectionError)
          End If
          sqlCmd = New SqlCommand
          sqlCmd.Connection = dbConn.Conn
          sqlCmd.CommandType = CommandType.StoredProcedure
          sqlCmd.CommandTimeout = cache.QueryTimeout
          sqlCmd.CommandText = cache.ProcName
          sqlCmd.Parameters.AddRange(cache.SQLParameters.ToArray)
          sqlAdapter.SelectCommand = sqlCmd
          sqlDataTable.BeginLoadData()
          sqlAdapter.Fill(sqlDataTable)
          sqlDataTable.EndLoadData()

          ' If MaxRows is Nothing the lifted comparison yields Nothing, which If treats as False,
          ' so nothing is trimmed. With MaxRows 500 and 501 rows returned, only the first 500 are
          ' kept and IsMaxRows is set.
          If sqlDataTable.Rows.Count > cache.MaxRows Then
            cache.IsMaxRows = True
            sqlDataTable = sqlDataTable.AsEnumerable.Take(cache.MaxRows.Value).CopyToDataTable
          End If

          cache.MasterData = sqlDataTable
          ' Reached only after a successful Fill, so failed fetches are never cached; the item is
          ' added before Finalise is called on it.
          CacheItemList.Add(cache)
          cache.Finalise(webUserName, timer, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          cache.Finalise(webUserName, timer, Nothing, Nothing, ex, False)
        Catch ex As Exception
          cache.Finalise(webUserName, timer, Nothing, ex, Nothing, False)
        Finally
          ' Runs on success and failure alike, closing the connection and disposing the connection
          ' and adapter.
          If dbConn IsNot Nothing Then dbConn.CloseConn()
          dbConn.Dispose()
          sqlAdapter.Dispose()
        End Try
        ' A failed fetch is returned as is, without the max-rows handler or ApplyLinq.
        If Not cache.Success Then Return cache
      End If

      ' Also fires for a cached hit that was trimmed when first fetched.
      If cache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cache)
      Return cache.ApplyLinq(WebUID)

    Finally
      RENNONOR.HideDALHourGlass?.Invoke
    End Try
'-end-cache-expiry-section-
'-end-header-

  End Function

  Public Function Delete( _
    TaxSelfEmploymentExpenseID As Integer?, _
    Optional WebUID As Integer? = Nothing, _
    Optional ClientID As Integer? = Nothing) As ProcResult

    ' Keeps the pre-delete ID for the change-log entry written after the delete.
    Dim A1_TaxSelfEmploymentExpenseID As Integer? = Nothing
    Dim sqlParameters As New List(Of SqlParameter)
    Dim webUserName As String = Nothing
    ' Default change-log setting; when WebUID is given it is replaced by the user's own
    ' HASCHANGELOG value.
    Dim isChangeLog As Boolean = RENNONOR.HasChangeLog
    RENNONOR.LastActivityDateTime = Date.Now
    Try
    sqlParameters.Add(ParameterHelper.CreateParameter("TaxSelfEmploymentExpenseID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentExpenseID))
    sqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

    Dim deleteResult As New ProcResult With {
      .ProcName = "usp_DeleteTaxSelfEmploymentExpense",
      .RootName = "TaxSelfEmploymentExpense",
      .Parameters = sqlParameters,
      .ProcType = Constants.Enums.ProcType.DELETE
    }

'-begin-header-  Do not put user code after this line
      '- read current data which is used later to populate change-log
      ' Note that we don't process the saves in Delete or the insert/update statements
      ' are created even though nothing has changed as we are processing records that have been selected with the highest level key

    '-begin-rowsecurity-section-
    If RENNONOR.IsRowSecurity Then
      ' Same rule as in Get: row security with no WebUID ends the call before any parameter is
      ' sent.
      If Not WebUID.HasValue Then
        deleteResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return deleteResult
      End If
    End If

    If WebUID.HasValue Then
      Dim webUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
      If Not webUser.Success Then
        deleteResult.Finalise(webUserName, Nothing, webUser.ExtendedErrorMessage, Nothing, Nothing, False)
        Return deleteResult
      End If
      webUserName = webUser.Data.Rows(0).Field(Of String)(Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      isChangeLog = webUser.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

      ' Passes the user's role ID; an empty result is treated as the role lacking the permission
      ' checked just below.
      Dim Result As Framework.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, webUser.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
      If Not Result.Success Then
        deleteResult.Finalise(webUserName, Nothing, Result.ExtendedErrorMessage, Nothing, Nothing, False)
        Return deleteResult
      End If
      If GeneralHelpers.IsEmpty(Result.Data) Then
        deleteResult.Finalise(webUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
        Return deleteResult
      End If

      ' Row-level check for the client and user; an empty result refuses the delete with the
      ' message below.
      Result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
      If Not Result.Success Then
        deleteResult.Finalise(webUserName, Nothing, Result.ExtendedErrorMessage, Nothing, Nothing, False)
        Return deleteResult
      End If
      If GeneralHelpers.IsEmpty(Result.Data) Then
        deleteResult.Finalise(webUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
        Return deleteResult
      End If
    End If
    '-end-rowsecurity-section-

    RENNONOR.ShowDALHourGlass?.Invoke

    Dim chg As New TELRAREL.Common.DAL.Helpers.ChangeLogHelper(False, True, False)
    Dim TaxSelfEmploymentExpense_Cache As CacheItem = Nothing
    Dim TaxReturnID As Integer? = Nothing
    Dim TaxReturnFullName As String = Nothing
    ' The row must be read before the delete runs, since its values feed the change log and cannot
    ' be read afterwards.
    If isChangeLog Then
      ' Goes through RENNONOR.DataLayer, so it runs the cached Get path with the same WebUID and
      ' its security rules.
      TaxSelfEmploymentExpense_Cache = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(TaxSelfEmploymentExpenseID, WebUID)
      If Not TaxSelfEmploymentExpense_Cache.Success Then
        deleteResult.Finalise(Nothing, Nothing, TaxSelfEmploymentExpense_Cache.ExtendedErrorMessage, Nothing, Nothing, False)
        Return deleteResult
      End If
      'get root parents here
      TaxReturnID = TaxSelfEmploymentExpense_Cache.Data.SafeRows(0)?.Field(Of Integer?)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.TAXRETURNID)
      If TaxReturnID.HasValue Then
        TaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
      End If

      If TaxSelfEmploymentExpense_Cache.Data.IsNotEmpty Then
        A1_TaxSelfEmploymentExpenseID = TaxSelfEmploymentExpense_Cache.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTEXPENSEID)
        Dim A1_TaxReturnID As Integer? = TaxSelfEmploymentExpense_Cache.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.TAXRETURNID)
        Dim A1_TaxSelfEmploymentID As Integer? = TaxSelfEmploymentExpense_Cache.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTID)
        Dim A1_ExpenseTypeID As Integer? = TaxSelfEmploymentExpense_Cache.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.EXPENSETYPEID)
        Dim A1_OtherExpenseTypeText As String = TaxSelfEmploymentExpense_Cache.Data.Rows(0).Field(Of String)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.OTHEREXPENSETEXT)
        Dim A1_CurrencyID As Integer? = TaxSelfEmploymentExpense_Cache.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.CURRENCYID)
        Dim A1_ExpenseAmt As Decimal? = TaxSelfEmploymentExpense_Cache.Data.Rows(0).Field(Of Decimal?)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.EXPENSEAMT)

        ' Each column's pre-delete value goes to chg.Compare; foreign-key fields also pass a
        ' display text (business name, expense type name, currency code), looked up only when the
        ' ID has a value.
        chg.Compare(Of Integer?)("TaxSelfEmploymentExpenseID", Nothing, A1_TaxSelfEmploymentExpenseID, Nothing, Nothing, False)
        chg.Compare(Of Integer?)("TaxReturnID", Nothing, A1_TaxReturnID, Nothing, Nothing, False)
        chg.Compare(Of Integer?)("Self Employment Business", Nothing, A1_TaxSelfEmploymentID, Nothing, If(A1_TaxSelfEmploymentID.HasValue, RENNONOR.DataLayer.TaxSelfEmployment.Get(A1_TaxSelfEmploymentID, WebUID).Data.SafeRows(0)?.Field(Of String)(Common.DAL.Silos.TaxSelfEmployment.Fields.BUSINESSNAME), Nothing), False)
        chg.Compare(Of Integer?)("Expense Type", Nothing, A1_ExpenseTypeID, Nothing, If(A1_ExpenseTypeID.HasValue, RENNONOR.DataLayer.ExpenseType.Get(A1_ExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Common.DAL.Silos.ExpenseType.Fields.EXPENSETYPENAME), Nothing), False)
        chg.Compare(Of String)("Other Expense Type", Nothing, A1_OtherExpenseTypeText, Nothing, Nothing, False)
        chg.Compare(Of Integer?)("Currency", Nothing, A1_CurrencyID, Nothing, If(A1_CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(A1_CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Common.DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
        chg.Compare(Of Decimal?)("Expense Amount", Nothing, A1_ExpenseAmt, Nothing, Nothing, False)
      End If
    End If

    Dim dbConn As New Connection
    Dim timer As Long = Date.Now.Ticks
    Try
      If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _
             _appDbCredentials.Password) Then
        Throw New Exception(dbConn.ConnectionError)
      End If
      Dim sqlCmd As New SqlCommand
      sqlCmd.Connection = dbConn.Conn
      sqlCmd.CommandType = CommandType.StoredProcedure
      ' Timeout comes from the delete procedure's own setting, not from the Get settings.
      sqlCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxSelfEmploymentExpense)
      sqlCmd.CommandText = deleteResult.ProcName
      sqlCmd.Parameters.AddRange(sqlParameters.ToArray)

      ' Parameters are the expense ID and WebUID built at the start; an exception here skips the
      ' change-log write but not the cache clearing in Finally.
      sqlCmd.ExecuteNonQuery()

      ' Outside web mode the delete is recorded through DBWebCacheExpiry.Save, keyed by the delete
      ' procedure.
      If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxSelfEmploymentExpense)

      ' AndAlso matters: when change logging is off the pre-read CacheItem stays Nothing and its
      ' Data is never touched.
      If isChangeLog AndAlso TaxSelfEmploymentExpense_Cache.Data.IsNotEmpty Then
        RENNONOR.DataLayer.ChangeLog.Save(
          Nothing,
          Constants.Enums.ChangeLogType.D,
          chg.ChangeText,
          A1_TaxSelfEmploymentExpenseID,
          TaxSelfEmploymentExpense_Cache.Data.Rows(0).Field(Of String)(Common.DAL.Silos.TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTEXPENSEFULLNAME),
          TaxReturnID,
          TaxReturnFullName,
          Constants.Enums.DBChangeLogKey.TaxSelfEmploymentExpense,
          WebUID,
          Nothing,
          Nothing
        )
      End If

      ' Success is finalised only after the change-log write, so a failing ChangeLog.Save is
      ' reported through the general exception branch.
      deleteResult.Finalise(webUserName, timer, Nothing, Nothing, Nothing, False)
    Catch ex As SqlException
      deleteResult.Finalise(webUserName, timer, Nothing, Nothing, ex, False)
    Catch ex As Exception
      deleteResult.Finalise(webUserName, timer, Nothing, ex, Nothing, False)
    Finally
      ' Clearing runs whether the delete succeeded or failed, so later reads of the listed silos
      ' go back to the database.
      CacheExpiry.ExpireDeleteRelatedCache
      If dbConn IsNot Nothing Then dbConn.CloseConn()
      dbConn.Dispose()
    End Try
    Return deleteResult
'-end-header-

    Finally
      ' Runs on every exit from Delete, including the security returns that happen before the
      ' hourglass is shown.
      RENNONOR.HideDALHourGlass?.Invoke
    End Try

  End Function

End Class

''' <summary>
''' Holds the list of caches that a tax self-employment expense delete invalidates.
''' </summary>
Public Class CacheExpiry
  ''' <summary>
  ''' Empties the CacheItemList of 29 silos reached through RENNONOR.DataLayer, among them
  ''' TaxSelfEmploymentExpense and its US and non-US list variants, self-employment, vehicle, tax
  ''' return question and TopData_TaxReturn caches. Any new silo whose cached data reflects these
  ''' expense rows must be added here, or it will keep serving deleted rows until its entries
  ''' expire.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
  End Sub
End Class
End Namespace
