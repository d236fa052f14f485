' Saves one US tax-interest record through the usp_SaveTaxInterest_US stored procedure and reports
' the outcome as a ProcResult. Parameters are built first. A security gate follows: if row
' security is on and no WebUID is given, the method exits; with a WebUID it checks role access and
' client row access. When change logging applies, the old row is read and compared field by field
' before the procedure runs. The new id is read back from the InputOutput parameter and the caches
' are expired. A change-log entry is written only after a successful save that changed something.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest_US

  Partial Public Class API

#Region " Public Methods "

    ''' <summary>
    ''' A TaxInterestID of Nothing means an insert and a value means an edit. ClientID is used only
    ''' by the row-security check, which runs only when WebUID has a value.
    ''' </summary>
    Public Function Save(
                        ByVal TaxInterestID As Integer?,
                        ByVal TaxReturnID As Integer?,
                        ByVal BankName As String,
                        ByVal BankAccountNo As String,
                        ByVal TSJTypeID As Integer?,
                        ByVal Form1099YNAnswerID As Integer?,
                        ByVal InterestAmt As Decimal?,
                        ByVal TaxAmt As Decimal?,
                        ByVal WebUID As Integer?,
                        Optional ByVal ClientID As Integer? = Nothing) As TELRAREL.Common.DAL.Framework.ProcResult
      'Auto-generated                                             10861
      Dim SPParameters As New List(Of SqlParameter)

      Dim AccessSecurity As Framework.CacheItem
      Dim CompositeUser As String = Nothing
      ' Drives the ChangeLogHelper mode and the ChangeLogTypeID written at the end: with
      ' TaxInterestID = Nothing this is False and the entry gets type 1, while a value such as 42
      ' gives True and type 2.
      Dim IsEditMode As Boolean = TaxInterestID.HasValue

      ' Figure out if we need to write to change-log
      Dim WriteChangeLog As Boolean = RENNONOR.HasChangeLog
      ' The activity time is stamped before any security check, so it is updated even when the
      ' save is later refused.
      RENNONOR.LastActivityDateTime = DateTime.Now

      ' This outer Try has no Catch and exists so the Finally hides the hourglass on every exit,
      ' including the early security returns.
      Try
        ' Populate SPParameters with values
        SPParameters.Add(ParameterHelper.CreateParameter("TaxInterestID", SqlDbType.Int, ParameterDirection.InputOutput, TaxInterestID))
        SPParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        SPParameters.Add(ParameterHelper.CreateParameter("BankName", SqlDbType.VarChar, ParameterDirection.Input, BankName))
        SPParameters.Add(ParameterHelper.CreateParameter("BankAccountNo", SqlDbType.VarChar, ParameterDirection.Input, BankAccountNo))
        SPParameters.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
        SPParameters.Add(ParameterHelper.CreateParameter("Form1099YNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form1099YNAnswerID))
        SPParameters.Add(ParameterHelper.CreateParameter("InterestAmt", SqlDbType.Decimal, ParameterDirection.Input, InterestAmt))
        SPParameters.Add(ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))
        SPParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' Create a ProcResult for Save
        Dim pr As New ProcResult With {
            .ProcName = "usp_SaveTaxInterest_US",
            .RootName = "TaxInterest_US",
            .Parameters = SPParameters,
            .ProcType = Enums.ProcType.SAVE
            }

        'Web: Note that if the Save Proc is getting a value passed to WEBUID even if the table doesn't have this column, we need to check UserRole as well as Client Access.
        'System: UserRole is already checked in the editor using the ShowInEditor event.
        If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
          'System, Exit without saving
          pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return pr
        End If
        'WEB: We need to check if row security is activated and check for role security
        'SYSTEM: We need to check for role security
        If WebUID.HasValue Then
          'Check Full Access by role
          AccessSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' A failed lookup is reported with its own error text, while CompositeUser is still
          ' Nothing at this point.
          If (Not AccessSecurity.Success) Then
            pr.Finalise(CompositeUser, errormessage:=AccessSecurity.ExtendedErrorMessage)
            Return pr
          Else
            ' From here on, every Finalise call carries the user's composite name, and the user's
            ' own change-log flag replaces the global one read earlier.
            CompositeUser = AccessSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            WriteChangeLog = AccessSecurity.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

            ' AccessSecurity is reused: the role id taken from the first row of the user lookup is
            ' passed with the fixed value 561 to the full-access check.
            AccessSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, AccessSecurity.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
            If (Not AccessSecurity.Success) Then
              pr.Finalise(CompositeUser, errormessage:=AccessSecurity.ExtendedErrorMessage)
              Return pr
            Else
              ' A successful lookup that returns no rows means access is denied, which is reported
              ' separately from a failed lookup.
              If GeneralHelpers.IsEmpty(AccessSecurity.Data) Then
                pr.Finalise(CompositeUser, errormessage:="The current user does not have role security permission to edit this data")
                Return pr
              End If
            End If

            'Check Row Security by Client
            AccessSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID:=ClientID, WebUID:=WebUID, CheckForAddEditDelete:=True)
            If (Not AccessSecurity.Success) Then
              pr.Finalise(CompositeUser, errormessage:=AccessSecurity.ExtendedErrorMessage)
              Return pr
            Else
              If GeneralHelpers.IsEmpty(AccessSecurity.Data) Then
                pr.Finalise(CompositeUser, errormessage:="The current user does not have row security permission to edit this data")
                Return pr
              End If
            End If
          End If
        End If

        ' The hourglass is shown only after all security checks pass; the null-conditional call
        ' does nothing when no handler is set.
        RENNONOR.ShowDALHourGlass?.Invoke()

        'Get the audit trail items
        Dim ChangeLog As New ChangeLogHelper(isEdit:=IsEditMode, IsDelete:=False)
        ' oldData is reused after the save to reload the stored row for the change-log item name.
        Dim oldData As Framework.CacheItem = Nothing
        Dim newTaxReturnID As Integer? = Nothing
        Dim newTaxReturnFullName As String = Nothing
        Dim oldTaxInterestID As Integer? = Nothing
        Dim oldTaxReturnID As Integer? = Nothing
        Dim oldBankName As String = Nothing
        Dim oldBankAccountNo As String = Nothing
        Dim oldTSJTypeID As Integer? = Nothing
        Dim oldForm1099YNAnswerID As Integer? = Nothing
        Dim oldInterestAmt As Decimal? = Nothing
        Dim oldTaxAmt As Decimal? = Nothing
        ' On an insert no old row is read, so every old value stays Nothing and each supplied
        ' field is logged as new.
        If WriteChangeLog Then
          If IsEditMode Then
            ' The old row must be read before the procedure overwrites it, and a failed read
            ' aborts the whole save before anything is written.
            oldData = RENNONOR.DataLayer.TaxInterest.Get(TaxInterestID, WebUID:=WebUID)
            If (Not oldData.Success) Then
              pr.Finalise(errormessage:=oldData.ExtendedErrorMessage)
              Return pr
            ElseIf GeneralHelpers.IsNotEmpty(oldData.Data) Then
              'Successful GET
              oldTaxInterestID = oldData.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.TAXINTERESTID)
              oldTaxReturnID = oldData.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.TAXRETURNID)
              oldBankName = oldData.Data.Rows(0).Field(Of String)(TaxInterest.Fields.BANKNAME)
              oldBankAccountNo = oldData.Data.Rows(0).Field(Of String)(TaxInterest.Fields.BANKACCOUNTNO)
              oldTSJTypeID = oldData.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.TSJTYPEID)
              oldForm1099YNAnswerID = oldData.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.FORM1099YNANSWERID)
              oldInterestAmt = oldData.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.INTERESTAMT)
              oldTaxAmt = oldData.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.TAXAMT)
            End If
          End If
          ' Each Compare takes a label, the new value and the old value, and accumulates
          ' ChangeText and HasChanges.
          ChangeLog.Compare("TaxInterestID", TaxInterestID, oldTaxInterestID)
          ChangeLog.Compare("TaxReturnID", TaxReturnID, oldTaxReturnID)
          ChangeLog.Compare("Bank Name", BankName, oldBankName)
          ChangeLog.Compare("Bank Account No", BankAccountNo, oldBankAccountNo)
          ' For lookup ids, display names are also passed for the new and old ids. SafeRows(…,
          ' 0)?. yields Nothing when the lookup has no row, so a missing type gives a Nothing name
          ' rather than an error.
          ChangeLog.Compare("Account Holder", TSJTypeID, oldTSJTypeID,
                            If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                            If(oldTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(oldTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing))
          ChangeLog.Compare("Form 1099-INT Provided?", Form1099YNAnswerID, oldForm1099YNAnswerID,
                            If(Form1099YNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, Form1099YNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                            If(oldForm1099YNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldForm1099YNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing))
          ChangeLog.Compare("Interest Amt", InterestAmt, oldInterestAmt)
          ChangeLog.Compare("Tax Withheld", TaxAmt, oldTaxAmt)
        End If

        ' The connection is created outside the inner Try so its Finally can close and dispose it.
        Dim Conn As New Connection 'create new connection
        'Get start time
        Dim SPStartTicks As Long = Now.Ticks
        Try

          ' Open & check connection to database
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            ' A failure to open the connection is turned into an Exception that is caught just
            ' below, so it becomes a failed ProcResult instead of propagating.
            Throw New Exception(Conn.ConnectionError)
          End If

          Dim comm As New SqlCommand

          With comm
            .Connection = Conn.Conn
            .CommandType = CommandType.StoredProcedure
            ' The timeout is looked up for this specific procedure.
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxInterest_US)
            .CommandText = pr.ProcName

            ' Add the parameters
            .Parameters.AddRange(SPParameters.ToArray)

            ' Execute the command.
            .ExecuteNonQuery()

            ' Get the identity value
            If (.Parameters("@TaxInterestID").Value Is DBNull.Value) Then
              Throw New Exception("No value was returned for TaxInterestID")
            End If
            ' ReturnValue holds the new id on an insert or the same id on an edit, and is used
            ' later as the change-log ItemID.
            pr.ReturnValue = DirectCast(.Parameters("@TaxInterestID").Value, Integer?)

          End With

          'Expire Web Cache
          If (Not RENNONOR.IsWeb) Then
            ' Web cache expiry is recorded only when not running as the web side.
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxInterest_US)
          End If

          ' Finalise the ProcResult
          pr.Finalise(CompositeUser, SPStartTicks)

        Catch sx As SqlException

          ' The SqlException handler must stay ahead of the general Exception handler, because VB
          ' runs the first Catch that matches.
          pr.Finalise(CompositeUser, SPStartTicks, sexception:=sx)

        Catch ex As Exception

          pr.Finalise(CompositeUser, SPStartTicks, exception:=ex)

        Finally
          ' Local caches are cleared even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          ' Because WriteChangeLog and pr.Success are both required, a failed save or one with no
          ' detected differences writes no log entry.
          If (WriteChangeLog AndAlso pr.Success AndAlso ChangeLog.HasChanges) Then
            'Successful Save
            oldData = RENNONOR.DataLayer.TaxInterest.Get(pr.ReturnValue, WebUID:=WebUID)
            newTaxReturnID = GeneralHelpers.SafeRows(oldData.Data, 0)?.Field(Of Integer?)(TaxInterest.Fields.TAXRETURNID)
            If newTaxReturnID.HasValue Then
              newTaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(newTaxReturnID, WebUID:=WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
            End If
            ' The parent fields come from the reloaded row, not from the TaxReturnID argument.
            RENNONOR.DataLayer.ChangeLog.Save(ChangeLogID:=Nothing, ChangeLogTypeID:=If(IsEditMode, 2, 1), ChangeText:=ChangeLog.ChangeText, ItemID:=pr.ReturnValue, ItemName:=GeneralHelpers.SafeRows(oldData.Data, 0)?.Field(Of String)(TaxInterest.Fields.TAXINTERESTFULLNAME), ParentItemID:=newTaxReturnID, ParentItemName:=newTaxReturnFullName, ProcRootID:=Enums.DBChangeLogKey.TaxInterest_US, FileRefID:=Nothing, WebUID:=WebUID)
          End If

          If (Conn IsNot Nothing) Then Conn.CloseConn()
          Conn.Dispose()

        End Try

        ' Return the process result
        Return pr

      Finally
        ' Runs on every exit, even the early security returns that happen before the hourglass is
        ' shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

End Namespace
