' Moves a tax expense record between the data layer and the editor's fields. RefreshControls loads
' the record for TaxExpenseID into SCREENDATA.CacheItem and copies its values into the controls; a
' new record instead gets category 3 and the tax return from the spawn parameters. The currency
' and expense type lists are fetched on every refresh, the latter filtered by category.
' Main_PreSave validates, Main_Save and Delete call the data layer, and IsDirty, which
' Configuration.Refresh reads, is cleared after a completed load or a successful save.
Imports TELRAREL.Common

Namespace TaxExpense_FEIEExpense.Editor

' TaxExpense_FEIEExpense.Editor MVC DataBinder.  Responsible for loading and binding data to the UI controls.
Public Class DataBinder
   Private ReadOnly _cfg As Configuration

   Public Property IsDirty As Boolean = False

   Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
   End Sub

   ''' <summary>
   ''' A failed fetch and a result that is not exactly one row both throw ScreenDataException,
   ''' differing only in the second flag; with no TaxExpenseID the cached row is cleared, so later
   ''' reads treat the record as new.
   ''' </summary>
   Private Sub LoadScreenData()
      With _cfg.Fields
         If .TaxExpenseID IsNot Nothing Then
            Dim cacheItem As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.TaxExpense.Get(.TaxExpenseID)
            If Not cacheItem.Success Then Throw New Structures.ScreenDataException(cacheItem, False, False)
            If Not cacheItem.IsSingleRow Then Throw New Structures.ScreenDataException(cacheItem, True, False)
            SCREENDATA.CacheItem = cacheItem
         Else
            SCREENDATA.CacheItem = Nothing
         End If
      End With
   End Sub

   Public Sub RefreshControls()
      With _cfg.Fields
         ' The flag stays set for the whole load and is restored in Finally, even when a
         ' ScreenDataException escapes to Configuration.Refresh.
         RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
         Try

         ' Only on first display are the fields cleared and TaxExpenseID taken from the spawn
         ' parameters; a Nothing ID means a new record.
         If Not _cfg.IsInitialised Then
            ' set any initial values (should only be done on initial display of the screen, entering screen for the first time, might also want to put this in the screen entering event)
            .ExpenseCategoryID = Nothing
            .TaxExpenseID = Nothing
            .TaxReturnID = Nothing
            .CurrencyIDComboBox.SelectedValue = Nothing
            .ExpenseAmtTextBox.Value = Nothing
            .OtherExpenseTextTextBox.Value = Nothing
            .TaxReturnStatusID_IsFinal = False
            .ExpenseTypeIDComboBox.SelectedValue = Nothing
            .IsOther = False

            .TaxExpenseID = _cfg.SpawnParameters.TaxExpenseID

         End If

         LoadScreenData()

         ' Leaves before any cached values are read; the Finally still restores events, and
         ' IsDirty keeps its previous value.
         If _cfg.IsAbortAndClose Then
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            Exit Sub
         End If

         ' load initial/default values - any edit controls are assigned their value from the data cache 
         If .TaxExpenseID IsNot Nothing Then .ExpenseCategoryID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxExpense.Fields.EXPENSECATEGORYID, True)

         ' The default category applies only to a new record on first display; later refreshes
         ' keep whatever ExpenseCategoryID already holds.
         If .TaxExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then
            .ExpenseCategoryID = 3
         End If

         If .TaxExpenseID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxExpense.Fields.TAXRETURNID, True)

         If .TaxExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

         SCREENDATA.CurrencyIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Currency.Get()
         If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
         .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
         If .TaxExpenseID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxExpense.Fields.CURRENCYID, True)

         If .TaxExpenseID IsNot Nothing Then .ExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxExpense.Fields.EXPENSEAMT, True)

         If .TaxExpenseID IsNot Nothing Then .OtherExpenseTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxExpense.Fields.OTHEREXPENSETEXT, True)

         If .TaxExpenseID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxExpense.Fields.TAXRETURNSTATUSID_ISFINAL, True)

         ' A new record has no row of its own, so finality is read from its tax return; for
         ' example, TaxExpenseID Nothing with TaxReturnID set reads TaxReturn_Simple for that ID.
         If .TaxExpenseID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)


         ' The expense type list is read-write and filled only when a category is known, using the
         ' types for that category; otherwise the combo is made read-only and keeps its previous
         ' list.
         If .ExpenseCategoryID IsNot Nothing Then
            .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.ExpenseType.Get(Nothing, .ExpenseCategoryID)
            If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM, False, False)
            .ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ExpenseType.Fields.EXPENSETYPEID, Common.DAL.Silos.ExpenseType.Fields.EXPENSETYPENAME)

         Else
            .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

         End If

         If .TaxExpenseID IsNot Nothing Then .ExpenseTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxExpense.Fields.EXPENSETYPEID, True)

         If .TaxExpenseID IsNot Nothing Then .IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxExpense.Fields.ISOTHER, True)

         ' For a new record IsOther comes from the selected expense type's own row rather than
         ' from a saved expense.
         If .TaxExpenseID Is Nothing AndAlso .ExpenseTypeIDComboBox.SelectedValue IsNot Nothing Then .IsOther = Common.Helpers.RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Common.DAL.Silos.ExpenseType.Fields.ISOTHER, True)

         ' The asterisk marks the description as required when the expense type is Other.
         If .IsOther Then
            .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
         Else
            .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
         End If
         Finally
         RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
         End Try

         ' Reached only when the load completes; an exception from the Try skips it and leaves
         ' IsDirty unchanged.
         Me.IsDirty = False

      End With
   End Sub

   Public Sub SetControlInitialValues()
   End Sub

   Public Function Main_PreSave() As Boolean
      With _cfg.Fields

         Dim errors As New List(Of String)

         ' An empty amount passes; only a value below MinValue is reported, e.g. -5 against a
         ' minimum of 0 adds one error and PreSave returns False.
         If .ExpenseAmtTextBox.Value IsNot Nothing Then
            If .ExpenseAmtTextBox.Value < .ExpenseAmtTextBox.MinValue Then errors.Add(String.Format("* Expense Amt is less than the minimum value ({0})", .ExpenseAmtTextBox.MinValue))
         End If

         ' display errors

         If errors.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)

         Return errors.Count = 0

      End With
   End Function

   Public Function Main_Save() As Boolean
      With _cfg.Fields
         ' Sends the current field and control values; a Nothing TaxExpenseID is passed as is.
         Dim ret As Common.DAL.Framework.ProcResult = Common.Helpers.RENNONOR.DataLayer.TaxExpense.Save(.TaxExpenseID, .TaxReturnID, .ExpenseCategoryID, .ExpenseTypeIDComboBox.SelectedValue, .OtherExpenseTextTextBox.Value, .CurrencyIDComboBox.SelectedValue, .ExpenseAmtTextBox.Value)

         If ret.Success Then
            ' Storing the returned ID makes a newly added record behave as an existing one on
            ' later saves and refreshes.
            .TaxExpenseID = ret.ReturnValue
            Me.IsDirty = False
         Else
            ' Only results that are not validation failures are logged; the user sees the message
            ' either way.
            If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ret.UserErrorMessage())
         End If

         ' Copied whether or not the save succeeded.
         _cfg.HasRowVersionValidation = ret.HasRowVersionValidation

         Return ret.Success
      End With
   End Function

   Public Function Delete() As Boolean
      Dim ret As Common.DAL.Framework.ProcResult = Common.Helpers.RENNONOR.DataLayer.TaxExpense.Delete(_cfg.Fields.TaxExpenseID)

      ' Success returns True without touching the fields or IsDirty; failures are logged and shown
      ' the same way as in Main_Save.
      If ret.Success Then
         Return True
      Else
         If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)
         RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ret.UserErrorMessage())
         Return False
      End If
   End Function
End Class
End Namespace
