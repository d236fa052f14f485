' Saves one non-US self-employment record through the usp_SaveTaxSelfEmployment_NonUS stored
' procedure and reports the outcome as a ProcResult instead of throwing. Save first builds the
' parameter list. When a WebUID is given, it checks the user, the user's role permission and the
' user's row access, and returns early with a failed result on any refusal. With change logging
' on, it reads the existing row and compares each field before the write. It then runs the
' procedure, takes the record ID back from the in/out parameter and expires caches, and writes one
' change log entry only when the save succeeded and something differed.
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmployment_NonUS
Partial Public Class API
  ''' <summary>
  ''' A TaxSelfEmploymentID makes this an edit of that record, while Nothing inserts a new one whose
  ''' ID comes back in ReturnValue. Failures reach the caller through the returned ProcResult, set
  ''' by Finalise, not as exceptions.
  ''' </summary>
  Public Function Save(ByVal [TaxSelfEmploymentID] As System.Nullable(Of Integer), ByVal [TaxReturnID] As System.Nullable(Of Integer), ByVal [TSJTypeID] As System.Nullable(Of Integer), ByVal [BusinessName] As String, ByVal [BusinessActivityAreaID] As System.Nullable(Of Integer), ByVal [BusinessActivityID] As System.Nullable(Of Integer), ByVal [OtherBusinessActivityName] As String, ByVal [AddressID] As System.Nullable(Of Integer), ByVal [CurrencyID] As System.Nullable(Of Integer), ByVal [Income] As System.Nullable(Of Decimal), ByVal [ExpenseYNAnswerID] As System.Nullable(Of Integer), ByVal [LocalTaxYNAnswerID] As System.Nullable(Of Integer), ByVal [LocalTax] As System.Nullable(Of Decimal), ByVal [StartDate] As System.Nullable(Of Date), ByVal [UsedHomeYNAnswerID] As System.Nullable(Of Integer), ByVal [BusinessSqFt] As System.Nullable(Of Integer), ByVal [HomeSqFt] As System.Nullable(Of Integer), ByVal [Notes] As String, ByVal [WebUID] As System.Nullable(Of Integer), Optional ByVal [ClientID] As System.Nullable(Of Integer) = Nothing) As ProcResult
    Dim procResult As ProcResult
    Dim ParamList As New List(Of SqlParameter)
    ' CreatedBy stays Nothing unless a WebUID is given, so results without a user are finalised
    ' with no user name.
    Dim CreatedBy As String = Nothing
    ' Example: TaxSelfEmploymentID = 42 gives isEdit = True, so the change log reads row 42 first
    ' and later logs with 2; Nothing gives False and logs with 1.
    Dim isEdit As Boolean = TaxSelfEmploymentID.HasValue
    ' Starts from the global setting, but the user's own HASCHANGELOG flag replaces it when a
    ' WebUID is supplied.
    Dim hasChangeLog = RENNONOR.HasChangeLog

    ' Set before any check, so even a call rejected by security updates the activity time.
    RENNONOR.LastActivityDateTime = Date.Now

    Try
      ' InputOutput lets the procedure write the saved record's ID back; on an insert it carries
      ' no ID in and is read back after ExecuteNonQuery.
      ParamList.Add(ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.InputOutput, TaxSelfEmploymentID))
      ParamList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
      ParamList.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
      ParamList.Add(ParameterHelper.CreateParameter("BusinessName", SqlDbType.VarChar, ParameterDirection.Input, BusinessName))
      ParamList.Add(ParameterHelper.CreateParameter("BusinessActivityAreaID", SqlDbType.Int, ParameterDirection.Input, BusinessActivityAreaID))
      ParamList.Add(ParameterHelper.CreateParameter("BusinessActivityID", SqlDbType.Int, ParameterDirection.Input, BusinessActivityID))
      ParamList.Add(ParameterHelper.CreateParameter("OtherBusinessActivityName", SqlDbType.VarChar, ParameterDirection.Input, OtherBusinessActivityName))
      ParamList.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))
      ParamList.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
      ParamList.Add(ParameterHelper.CreateParameter("Income", SqlDbType.Decimal, ParameterDirection.Input, Income))
      ParamList.Add(ParameterHelper.CreateParameter("ExpenseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ExpenseYNAnswerID))
      ParamList.Add(ParameterHelper.CreateParameter("LocalTaxYNAnswerID", SqlDbType.Int, ParameterDirection.Input, LocalTaxYNAnswerID))
      ParamList.Add(ParameterHelper.CreateParameter("LocalTax", SqlDbType.Decimal, ParameterDirection.Input, LocalTax))
      ParamList.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))
      ParamList.Add(ParameterHelper.CreateParameter("UsedHomeYNAnswerID", SqlDbType.Int, ParameterDirection.Input, UsedHomeYNAnswerID))
      ParamList.Add(ParameterHelper.CreateParameter("BusinessSqFt", SqlDbType.Int, ParameterDirection.Input, BusinessSqFt))
      ParamList.Add(ParameterHelper.CreateParameter("HomeSqFt", SqlDbType.Int, ParameterDirection.Input, HomeSqFt))
      ParamList.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
      ParamList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
      ' The same ParamList feeds both the ProcResult and the SqlCommand built later, so a new
      ' parameter only needs adding here once.
      procResult = New ProcResult With {.ProcName = "usp_SaveTaxSelfEmployment_NonUS", .RootName = "TaxSelfEmployment_NonUS", .Parameters = ParamList, .ProcType = Enums.ProcType.SAVE}

      ' With row security on, a call without a WebUID is finalised and returned before any lookup
      ' or database write.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return procResult
      End If
      If WebUID.HasValue Then
        'Row Security
        Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not userResult.Success Then
          procResult.Finalise(CreatedBy, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If
        ' Only the first row of the user lookup is read; it supplies the CreatedBy name and
        ' overrides hasChangeLog.
        CreatedBy = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        hasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

        ' Checks the user's role ID against a fixed numeric ID; an empty result below means the
        ' role lacks full access.
        userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
        If Not userResult.Success Then
          procResult.Finalise(CreatedBy, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If
        If GeneralHelpers.IsEmpty(userResult.Data) Then
          procResult.Finalise(CreatedBy, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return procResult
        End If
        'wrap in an If statement to have this security on whatever other conditions you need. For example, you may not need it on Saves().
        userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not userResult.Success Then
          procResult.Finalise(CreatedBy, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If
        If GeneralHelpers.IsEmpty(userResult.Data) Then
          procResult.Finalise(CreatedBy, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return procResult
        End If

      End If

      ' The null-conditional Invoke does nothing when no handler is set; the matching hide runs in
      ' the outer Finally.
      RENNONOR.ShowDALHourGlass?.Invoke()

      ' isEdit tells the helper whether the entry describes changes to an existing record or a new
      ' one.
      Dim changeLog As New TELRAREL.Common.DAL.Helpers.ChangeLogHelper(isEdit, False, False)
      Dim changeLogResult As CacheItem = Nothing
      ' Filled only after a successful save, from the saved row, to tie the log entry to its tax
      ' return; logTaxReturnID2 separately holds the pre-edit TaxReturnID used in the comparison.
      Dim logTaxReturnID As System.Nullable(Of Integer) = Nothing
      Dim logTaxReturnIDName As String = Nothing
      Dim logTaxSelfEmploymentID As System.Nullable(Of Integer) = Nothing
      Dim logTaxReturnID2 As System.Nullable(Of Integer) = Nothing
      Dim logTSJTypeID As System.Nullable(Of Integer) = Nothing
      Dim logBusinessName As String = Nothing
      Dim logBusinessActivityAreaID As System.Nullable(Of Integer) = Nothing
      Dim logBusinessActivityID As System.Nullable(Of Integer) = Nothing
      Dim logOtherBusinessActivityName As String = Nothing
      Dim logAddressID As System.Nullable(Of Integer) = Nothing
      Dim logCurrencyID As System.Nullable(Of Integer) = Nothing
      Dim logIncome As System.Nullable(Of Decimal) = Nothing
      Dim logExpenseYNAnswerID As System.Nullable(Of Integer) = Nothing
      Dim logLocalTaxYNAnswerID As System.Nullable(Of Integer) = Nothing
      Dim logLocalTax As System.Nullable(Of Decimal) = Nothing
      Dim logStartDate As System.Nullable(Of Date) = Nothing
      Dim logUsedHomeYNAnswerID As System.Nullable(Of Integer) = Nothing
      Dim logBusinessSqFt As System.Nullable(Of Integer) = Nothing
      Dim logHomeSqFt As System.Nullable(Of Integer) = Nothing
      Dim logNotes As String = Nothing

      'Changelog
      If hasChangeLog Then
        If isEdit Then
          ' Reads the current row through the TaxSelfEmployment silo; a failed read aborts the
          ' whole save before anything is written.
          changeLogResult = RENNONOR.DataLayer.TaxSelfEmployment.Get(TaxSelfEmploymentID, WebUID)
          If Not changeLogResult.Success Then
            procResult.Finalise(CreatedBy, Nothing, changeLogResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          ' If the row is not found, every old value stays Nothing, so each supplied field is
          ' logged as newly set.
          If GeneralHelpers.IsNotEmpty(changeLogResult.Data) Then
            logTaxSelfEmploymentID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTID)
            logTaxReturnID2 = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.TAXRETURNID)
            logTSJTypeID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.TSJTYPEID)
            logBusinessName = changeLogResult.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmployment.Fields.BUSINESSNAME)
            logBusinessActivityAreaID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID)
            logBusinessActivityID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYID)
            logOtherBusinessActivityName = changeLogResult.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME)
            logAddressID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.ADDRESSID)
            logCurrencyID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.CURRENCYID)
            logIncome = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(Silos.TaxSelfEmployment.Fields.INCOME)
            logExpenseYNAnswerID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.EXPENSEYNANSWERID)
            logLocalTaxYNAnswerID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.LOCALTAXYNANSWERID)
            logLocalTax = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(Silos.TaxSelfEmployment.Fields.LOCALTAX)
            logStartDate = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Date))(Silos.TaxSelfEmployment.Fields.STARTDATE)
            logUsedHomeYNAnswerID = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.USEDHOMEYNANSWERID)
            logBusinessSqFt = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.BUSINESSSQFT)
            logHomeSqFt = changeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.HOMESQFT)
            logNotes = changeLogResult.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmployment.Fields.NOTES)
          End If
        End If
        ' Plain fields pass Nothing for both display texts; the lookup IDs below also pass
        ' looked-up names, so the log can show text and not only IDs.
        changeLog.Compare("TaxSelfEmploymentID", TaxSelfEmploymentID, logTaxSelfEmploymentID, Nothing, Nothing, False)
        changeLog.Compare("TaxReturnID", TaxReturnID, logTaxReturnID2, Nothing, Nothing, False)
        ' Each side is looked up only when its ID has a value; SafeRows(0)?. yields Nothing when
        ' the lookup returns no row, so a missing entry gives no name instead of an error.
        changeLog.Compare("Business Proprietor", TSJTypeID, logTSJTypeID, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing), If(logTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(logTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing), False)
        changeLog.Compare("Business Name", BusinessName, logBusinessName, Nothing, Nothing, False)
        changeLog.Compare("Business Activity Area", BusinessActivityAreaID, logBusinessActivityAreaID, If(BusinessActivityAreaID.HasValue, RENNONOR.DataLayer.BusinessActivityArea.Get(BusinessActivityAreaID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME), Nothing), If(logBusinessActivityAreaID.HasValue, RENNONOR.DataLayer.BusinessActivityArea.Get(logBusinessActivityAreaID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME), Nothing), False)
        changeLog.Compare("Business Activity", BusinessActivityID, logBusinessActivityID, If(BusinessActivityID.HasValue, RENNONOR.DataLayer.BusinessActivity.Get(BusinessActivityID, Nothing, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.BusinessActivity.Fields.BUSINESSACTIVITYNAME), Nothing), If(logBusinessActivityID.HasValue, RENNONOR.DataLayer.BusinessActivity.Get(logBusinessActivityID, Nothing, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.BusinessActivity.Fields.BUSINESSACTIVITYNAME), Nothing), False)
        changeLog.Compare("Other Business Activity Name", OtherBusinessActivityName, logOtherBusinessActivityName, Nothing, Nothing, False)
        changeLog.Compare("Business Address", AddressID, logAddressID, If(AddressID.HasValue, RENNONOR.DataLayer.Address.Get(AddressID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Address.Fields.FULLADDRESS), Nothing), If(logAddressID.HasValue, RENNONOR.DataLayer.Address.Get(logAddressID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Address.Fields.FULLADDRESS), Nothing), False)
        changeLog.Compare("Currency", CurrencyID, logCurrencyID, If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), Nothing), If(logCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(logCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
        changeLog.Compare("Income", Income, logIncome, Nothing, Nothing, False)
        changeLog.Compare("Associated Expenses?", ExpenseYNAnswerID, logExpenseYNAnswerID, If(ExpenseYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ExpenseYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(logExpenseYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, logExpenseYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
        changeLog.Compare("Local Tax Paid on Income?", LocalTaxYNAnswerID, logLocalTaxYNAnswerID, If(LocalTaxYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, LocalTaxYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(logLocalTaxYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, logLocalTaxYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
        changeLog.Compare("Tax Return Tax Due Amt", LocalTax, logLocalTax, Nothing, Nothing, False)
        ' The date comparison is the only one that passes True as the last argument.
        changeLog.Compare("Date Started or Incorporated", StartDate, logStartDate, Nothing, Nothing, True)
        changeLog.Compare("Used Home?", UsedHomeYNAnswerID, logUsedHomeYNAnswerID, If(UsedHomeYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, UsedHomeYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(logUsedHomeYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, logUsedHomeYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
        changeLog.Compare("Business Sq Ft", BusinessSqFt, logBusinessSqFt, Nothing, Nothing, False)
        changeLog.Compare("Home Sq Ft", HomeSqFt, logHomeSqFt, Nothing, Nothing, False)
        changeLog.Compare("Notes", Notes, logNotes, Nothing, Nothing, False)
      End If

      ' The connection has its own Try so the Finally can close it whatever the procedure call
      ' does.
      Dim Conn As New Connection
      ' The start time in ticks goes to Finalise on every path from here on, failures included.
      Dim actionStartTicks As Long = DateTime.Now.Ticks
      Try
        ' A failed open is turned into an exception so the Catch below records
        ' Conn.ConnectionError in the result.
        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
                             _appDbCredentials.Password) Then
          Throw New Exception(Conn.ConnectionError)
        End If
        Dim sproc As SqlCommand = New SqlCommand With {
            .Connection = Conn.Conn, .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxSelfEmployment_NonUS), .CommandText = procResult.ProcName
            }
        sproc.Parameters.AddRange(ParamList.ToArray())

        ' No result set is read; the only output used is the in/out ID parameter.
        sproc.ExecuteNonQuery()

        ' DBNull means the procedure did not set the ID; the exception lands in the general Catch
        ' and marks the save failed, which also blocks the change log entry.
        If sproc.Parameters("@TaxSelfEmploymentID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for TaxSelfEmploymentID")
        Else
          ' The boxed Integer unboxes directly to Integer?, so ReturnValue holds the saved
          ' record's ID, for example the new ID after an insert.
          procResult.ReturnValue = DirectCast(sproc.Parameters("@TaxSelfEmploymentID").Value, Integer?)
        End If

        ' Only non-web runs save a web cache expiry entry for this procedure.
        If Not RENNONOR.IsWeb Then
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxSelfEmployment_NonUS)
        End If

        ' With no error arguments the result is marked successful, and procResult.Success then
        ' gates the change log below.
        procResult.Finalise(CreatedBy, actionStartTicks, Nothing, Nothing, Nothing, False)
      Catch sqlEx As SqlException
        ' SQL errors and other exceptions go into separate Finalise arguments.
        procResult.Finalise(CreatedBy, actionStartTicks, Nothing, Nothing, sqlEx, False)
      Catch Ex As Exception
        procResult.Finalise(CreatedBy, actionStartTicks, Nothing, Ex, Nothing, False)
      Finally
        'cache expiry
        CacheExpiry.ExpireSaveRelatedCache()

        'Changelog
        If hasChangeLog AndAlso procResult.Success AndAlso changeLog.HasChanges Then
          ' Re-reads the saved row by ReturnValue to get its full display name and parent
          ' TaxReturnID for the log entry.
          changeLogResult = RENNONOR.DataLayer.TaxSelfEmployment.Get(procResult.ReturnValue, WebUID)
          logTaxReturnID = changeLogResult.Data.SafeRows(0)?.Field(Of System.Nullable(Of Integer))(Silos.TaxSelfEmployment.Fields.TAXRETURNID)
          If logTaxReturnID.HasValue Then
            ' The tax return's display name is fetched only when the saved row has a parent
            ' TaxReturnID.
            logTaxReturnIDName = RENNONOR.DataLayer.TaxReturn_Simple.Get(logTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
          End If
          ' Passes 2 for an edit and 1 for an insert, along with the collected change text and the
          ' saved ID.
          RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isEdit, 2, 1), changeLog.ChangeText, procResult.ReturnValue, changeLogResult.Data.SafeRows(0)?.Field(Of String)(Silos.TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTFULLNAME), logTaxReturnID, logTaxReturnIDName, Enums.DBChangeLogKey.TaxSelfEmployment_NonUS, WebUID, Nothing, Nothing)
        End If

        If Conn IsNot Nothing Then
          Conn.CloseConn()
        End If
        ' Dispose runs after CloseConn on every path, whether the procedure succeeded or threw.
        Conn.Dispose()
      End Try

      ' Returned from inside the outer Try, so the hourglass is hidden in the Finally before the
      ' caller gets the result.
      Return procResult
    Finally
      ' Runs on every exit, including the early security returns made before the hourglass was
      ' shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function


End Class
End Namespace
