' Saves one US self-employment expense row through a stored procedure, wrapping the call in user,
' role and row security checks, optional change logging and cache clearing. Save builds the
' parameter list first. When a WebUID is given, it then checks the user's record, full-access role
' and row access before touching the database. If change logging applies, it reads the existing
' row and compares each field before the procedure runs, and it writes a change-log entry only
' after a successful save. Related caches are cleared through CacheExpiry whenever the database
' step is reached, and the hourglass callback is hidden on every exit.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmploymentExpense_US

Public Class API

#Region " Declarations "

  ''' <summary>
  ''' Server, database and login used to open a new connection on each Save call; set once by the
  ''' constructor.
  ''' </summary>
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  ''' <summary>
  ''' Cached results matched by CacheItemID; CacheExists scans this list.
  ''' </summary>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "TaxSelfEmploymentExpense_US"

#End Region

#Region " Properties "

  ''' <summary>
  ''' Default indexer, so api(id) tests the cache. It is True only when exactly one item carries the
  ''' id, so both no match and duplicate matches give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Constructor "

  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    MyBase.New()
    Me._appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " Methods "

  ''' <summary>
  ''' Writes a row and returns a ProcResult whose ReturnValue is the id written back by the
  ''' procedure. A null TaxSelfEmploymentExpenseID means a new record, and a value means an existing
  ''' one. ClientID is used only for the row-security check and is never sent to the procedure.
  ''' Failures found by the checks or the database call are reported through Finalise on the result.
  ''' </summary>
  Public Function Save(TaxSelfEmploymentExpenseID As Integer?, TaxReturnID As Integer?, TaxSelfEmploymentID As Integer?, ExpenseTypeID As Integer?, OtherExpenseText As String, ExpenseAmt As Decimal?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As Framework.ProcResult

    Dim ds As Framework.CacheItem
    Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)()
    Dim procResult As Framework.ProcResult
    Dim htmlResult As String = Nothing
    Dim HasChangeLog As Boolean
    ' A supplied id marks an existing record, which drives the pre-save read, the ChangeLogHelper
    ' mode and the change-log action value.
    Dim IsChild As Boolean = TaxSelfEmploymentExpenseID.HasValue
    Dim CompositeUserName As String = Nothing

    ' Global default; a supplied WebUID replaces it with that user's own flag.
    HasChangeLog = RENNONOR.HasChangeLog
    RENNONOR.LastActivityDateTime = Date.Now
    'SET UP PARAMETERS
    Try

      ' InputOutput so the procedure can hand back the id that is read after execution.
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentExpenseID", Data.SqlDbType.Int, ParameterDirection.InputOutput, TaxSelfEmploymentExpenseID))
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", Data.SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentID", Data.SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID))
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExpenseTypeID", Data.SqlDbType.Int, ParameterDirection.Input, ExpenseTypeID))
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("OtherExpenseText", Data.SqlDbType.VarChar, ParameterDirection.Input, OtherExpenseText))
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExpenseAmt", Data.SqlDbType.Decimal, ParameterDirection.Input, ExpenseAmt))
      ' WebUID goes to the procedure as well as to the security checks below; ClientID has no
      ' parameter here.
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", Data.SqlDbType.Int, ParameterDirection.Input, WebUID))

      procResult = New Framework.ProcResult With {
              .ProcName = "usp_SaveTaxSelfEmploymentExpense_US",
              .RootName = "TaxSelfEmploymentExpense_US",
              .Parameters = params,
              .ProcType = Constants.Enums.ProcType.SAVE
        }

      ' Under row security, a call without a WebUID is refused before any lookup or database work,
      ' finalised with True as the last argument instead of an error message.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return procResult
      End If

      ' The three checks run in order, and each returns at its first failure: user lookup, role
      ' full access, then row access. The composite name found first is passed to the later
      ' security failures and to the final result.
      If WebUID.HasValue Then

        ds = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not ds.Success Then
          procResult.Finalise(CompositeUserName, Nothing, ds.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If

        CompositeUserName = ds.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        ' The user's own flag overrides the global one, so change logging can differ per user.
        HasChangeLog = ds.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

        ' Full access is requested with the fixed value 561 and the user's role id; an empty table
        ' means the role may not edit.
        ds = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ds.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
        If Not ds.Success Then
          procResult.Finalise(CompositeUserName, Nothing, ds.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If

        If GeneralHelpers.IsEmpty(ds.Data) Then
          procResult.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return procResult
        End If

        ds = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not ds.Success Then
          procResult.Finalise(CompositeUserName, Nothing, ds.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If

        ' An empty row-security result for this ClientID and WebUID refuses the edit.
        If GeneralHelpers.IsEmpty(ds.Data) Then
          procResult.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return procResult
        End If

      End If

      ' Shown only after security passes, while the outer Finally hides it on every exit,
      ' including the early returns above.
      RENNONOR.ShowDALHourGlass?.Invoke()

      ' Change log handling
      Dim _changeLog As New DAL.Helpers.ChangeLogHelper(IsChild, False, False)
      Dim _currentDataRow As DataRow = Nothing
      Dim _currentTaxSelfEmploymentExpenseID As Integer? = Nothing
      Dim _currentTaxReturnID As Integer? = Nothing
      Dim _currentTaxSelfEmploymentID As Integer? = Nothing
      Dim _currentExpenseTypeID As Integer? = Nothing
      Dim _currentOtherExpenseText As String = Nothing
      Dim _currentExpenseAmt As Decimal? = Nothing
      Dim _parentTaxReturnID As Integer? = Nothing

      ' Old values must be read before the procedure runs, since afterwards the row already holds
      ' the new ones.
      If HasChangeLog Then
        'If we are updating an existing record we need to get the current values before we attempt to update as they may be passed in as blank
        'if the data has been changed from null to blank

        If IsChild Then
          ds = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(TaxSelfEmploymentExpenseID, WebUID)
          If Not ds.Success Then
            procResult.Finalise(Nothing, Nothing, ds.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If

          ' If the existing row is not found, the current values stay Nothing and each supplied
          ' field is compared against null.
          If GeneralHelpers.IsNotEmpty(ds.Data) Then
            _currentDataRow = ds.Data.Rows(0)
            _currentTaxSelfEmploymentExpenseID = _currentDataRow.Field(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTEXPENSEID)
            _currentTaxReturnID = _currentDataRow.Field(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.TAXRETURNID)
            _currentTaxSelfEmploymentID = _currentDataRow.Field(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTID)
            _currentExpenseTypeID = _currentDataRow.Field(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.EXPENSETYPEID)
            _currentOtherExpenseText = _currentDataRow.Field(Of String)(Silos.TaxSelfEmploymentExpense.Fields.OTHEREXPENSETEXT)
            _currentExpenseAmt = _currentDataRow.Field(Of Decimal?)(Silos.TaxSelfEmploymentExpense.Fields.EXPENSEAMT)
          End If
        End If

        'Compare each record return data against the current data
        _changeLog.Compare("TaxSelfEmploymentExpenseID", TaxSelfEmploymentExpenseID, _currentTaxSelfEmploymentExpenseID, Nothing, Nothing, False)
        _changeLog.Compare("TaxReturnID", TaxReturnID, _currentTaxReturnID, Nothing, Nothing, False)
        ' For the business and the expense type, readable names are looked up for both the new and
        ' old ids so the log shows names. Each side is skipped when its id is null, and the ?.
        ' leaves a name Nothing when SafeRows gives no row.
        _changeLog.Compare("Self Employment Business", TaxSelfEmploymentID, _currentTaxSelfEmploymentID, If(TaxSelfEmploymentID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxSelfEmployment.Get(TaxSelfEmploymentID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxSelfEmployment.Fields.BUSINESSNAME)), If(_currentTaxSelfEmploymentID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxSelfEmployment.Get(_currentTaxSelfEmploymentID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxSelfEmployment.Fields.BUSINESSNAME)), False)
        _changeLog.Compare("Expense Type", ExpenseTypeID, _currentExpenseTypeID, If(ExpenseTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.ExpenseType.Get(ExpenseTypeID, Nothing, False, WebUID).Data, 0)?.Field(Of String)(Silos.ExpenseType.Fields.EXPENSETYPENAME)), If(_currentExpenseTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.ExpenseType.Get(_currentExpenseTypeID, Nothing, False, WebUID).Data, 0)?.Field(Of String)(Silos.ExpenseType.Fields.EXPENSETYPENAME)), False)
        _changeLog.Compare("Other Expense Type", OtherExpenseText, _currentOtherExpenseText, Nothing, Nothing, False)
        _changeLog.Compare("Expense Amount", ExpenseAmt, _currentExpenseAmt, Nothing, Nothing, False)

      End If

      'MAKE THE DATABASE CALL TO THE SPROC
      Dim conn As New Framework.Connection

      ' Start ticks are handed to Finalise on both success and failure.
      Dim timer As Long = System.DateTime.Now.Ticks
      Try

        ' A failed open becomes an exception, so the generic Catch reports it with the connection
        ' error text.
        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
          Throw New Exception(conn.ConnectionError)
        End If

        ' The timeout comes from a per-procedure lookup rather than the command default.
        Dim cmd = New Microsoft.Data.SqlClient.SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = System.Data.CommandType.StoredProcedure,
                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxSelfEmploymentExpense_US),
                .CommandText = procResult.ProcName
            }

        cmd.Parameters.AddRange(params.ToArray)
        'Run the proc
        cmd.ExecuteNonQuery()

        'GET THE RETURN VALUE TO PUT IN THE REFERENCE FIELD
        If cmd.Parameters("@TaxSelfEmploymentExpenseID").Value Is DBNull.Value Then
          ' A null output id counts as failure even when the procedure raised no error; the
          ' generic Catch finalises it.
          Throw New Exception("No value was returned for TaxSelfEmploymentExpenseID")
        Else
          procResult.ReturnValue = DirectCast(cmd.Parameters("@TaxSelfEmploymentExpenseID").Value, Integer?)
        End If

        ' Outside web mode, a cache-expiry entry is saved for this procedure.
        If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxSelfEmploymentExpense_US)
        procResult.Finalise(CompositeUserName, timer, Nothing, Nothing, Nothing, False)

      Catch ex As Microsoft.Data.SqlClient.SqlException
        ' SQL errors go in Finalise's fifth argument and other exceptions in the fourth.
        procResult.Finalise(CompositeUserName, timer, Nothing, Nothing, ex, False)
      Catch ex As Exception
        procResult.Finalise(CompositeUserName, timer, Nothing, ex, Nothing, False)
      Finally
        ' Expire any cache results that could be effected by this update
        CacheExpiry.ExpireSaveRelatedCache()

        ' The log is written only after a successful save with detected changes. The saved row is
        ' re-read by the returned id to get its full name and parent tax return, and that return's
        ' full name becomes the HTML text.
        If HasChangeLog AndAlso procResult.Success AndAlso _changeLog.HasChanges Then
          Dim newItem As Framework.CacheItem = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(procResult.ReturnValue, WebUID)
          _parentTaxReturnID = GeneralHelpers.SafeRows(newItem.Data, 0)?.Field(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.TAXRETURNID)
          If _parentTaxReturnID IsNot Nothing Then
            htmlResult = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(_parentTaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
          End If

          ' The action value is 2 for an existing record and 1 for a new one.
          RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsChild, 2, 1), _changeLog.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(newItem.Data, 0)?.Field(Of String)(Silos.TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTEXPENSEFULLNAME), _parentTaxReturnID, htmlResult, Constants.Enums.DBChangeLogKey.TaxSelfEmploymentExpense_US, WebUID, Nothing, Nothing)
        End If

        ' The connection closes after the change-log write, whether or not the save succeeded, and
        ' is then disposed.
        If conn IsNot Nothing Then
          conn.CloseConn()
        End If

        conn.Dispose()

      End Try

      ' Reached even when the save failed, because the inner Catch blocks handle every exception
      ' from the database step.
      Return procResult

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

#End Region

End Class

End Namespace
