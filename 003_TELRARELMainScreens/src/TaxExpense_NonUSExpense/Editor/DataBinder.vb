' Moves data between the tax expense store and the editor's field controls. RefreshControls resets
' the fields on first load, then fills them either from the cached expense row for an existing
' record or from spawn parameters and defaults for a new one, loading the currency and
' expense-type lists along the way. Main_PreSave checks the amount before Main_Save writes the
' fields back and records the returned ID, and Delete removes the current record. IsDirty is
' cleared after a full refresh or a successful save.
Option Explicit On

Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace TaxExpense_NonUSExpense.Editor
Public Class DataBinder
	Private ReadOnly _cfg As Configuration

	Public Property IsDirty As Boolean = False

	Public Sub New(config As Configuration)
		_cfg = config
		IsDirty = False
	End Sub

	''' <summary>
	''' Caches the stored row for the current TaxExpenseID. A failed read and a read that does not
	''' give a single row both throw, with different exception flags, so the later GetSingleValue
	''' calls can rely on one row; with no ID the cache is cleared, which marks a new record.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields
			If .TaxExpenseID IsNot Nothing Then
				Dim item = RENNONOR.DataLayer.TaxExpense.Get(.TaxExpenseID, Nothing)
				If Not item.Success Then
					Throw New Common.Structures.ScreenDataException(item, False, False)
				ElseIf Not item.IsSingleRow Then
					Throw New Common.Structures.ScreenDataException(item, True, False)
				End If
				SCREENDATA.CacheItem = item
			Else
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub
	Public Sub RefreshControls()
		With _cfg.Fields
			' Events stay suppressed while the controls are filled so change handlers do not fire;
			' the Finally restores them even when a load throws.
			WFSV.IsSuppressEvents = True
			Try

			' Only on the first load are all fields blanked and the record ID taken from the spawn
			' parameters; later refreshes keep the user's current control values.
			If Not _cfg.IsInitialised Then
				.ExpenseCategoryID = Nothing
				.HasProformaData = False
				.TaxExpenseID = Nothing
				.TaxReturnID = Nothing
				.CurrencyIDComboBox.SelectedValue = Nothing
				.ExpenseAmtTextBox.Value = Nothing
				.OtherExpenseTextTextBox.Value = Nothing
				.PriorYearExpenseAmtUSDTextBox.Value = Nothing
				.TaxReturnStatusID_IsFinal = False
				.ExpenseTypeIDComboBox.SelectedValue = Nothing
				.IsOther = False
				.TaxExpenseID = _cfg.SpawnParameters.TaxExpenseID
			End If

			LoadScreenData()

			' If the load marked the screen for closing, the rest of the refresh is skipped.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			' Values come from the cached row when a record is being edited. For a new record,
			' category and tax return come from a default and the spawn parameters only on first
			' load, and otherwise keep their current values; for example, a new expense opened
			' with TaxReturnID 7 gets ExpenseCategoryID 2 and TaxReturnID 7.
			If .TaxExpenseID IsNot Nothing Then .ExpenseCategoryID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxExpense.Fields.EXPENSECATEGORYID, True)
			If .TaxExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then .ExpenseCategoryID = 2
			If .TaxExpenseID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxExpense.Fields.HASPROFORMADATA, True)
			If .TaxExpenseID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxExpense.Fields.TAXRETURNID, True)
			If .TaxExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

			'Populate CurrencyIDComboBox
			SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
			' The currency list is refetched on every refresh, and a failed read aborts through
			' the exception.
			If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then
				Throw New Common.Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
			End If
			.CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

			If .TaxExpenseID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxExpense.Fields.CURRENCYID, True)
			If .TaxExpenseID IsNot Nothing Then .ExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxExpense.Fields.EXPENSEAMT, True)
			If .TaxExpenseID IsNot Nothing Then .OtherExpenseTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxExpense.Fields.OTHEREXPENSETEXT, True)
			If .TaxExpenseID IsNot Nothing Then .PriorYearExpenseAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxExpense.Fields.PRIORYEAREXPENSEAMTUSD, True)
			If .TaxExpenseID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxExpense.Fields.TAXRETURNSTATUSID_ISFINAL, True)
			' A new record has no row of its own, so the final-status flag is read from its tax
			' return; with no tax return the flag keeps its previous value.
			If .TaxExpenseID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)

			'Populate ExpenseTypeIDComboBox
			If .ExpenseCategoryID IsNot Nothing Then
				' With a category set, the combo inherits its permissions and is filled with that
				' category's types; the Else branch makes it read-only and leaves it unfilled.
				.ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Inherit
				SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType.Get(Nothing, .ExpenseCategoryID, False, Nothing)
				If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then
					Throw New Common.Structures.ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM, False, False)
				End If
				.ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ExpenseType.Fields.EXPENSETYPEID, Common.DAL.Silos.ExpenseType.Fields.EXPENSETYPENAME)
			Else
				.ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
			End If

			If .TaxExpenseID IsNot Nothing Then .ExpenseTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxExpense.Fields.EXPENSETYPEID, True)

			If .TaxExpenseID IsNot Nothing Then .IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxExpense.Fields.ISOTHER, True)
			' For a new record IsOther comes from the selected expense type; right after the
			' first-load reset no type is selected, so this applies only on a later refresh after
			' the user picks one.
			If .TaxExpenseID Is Nothing AndAlso .ExpenseTypeIDComboBox.SelectedValue IsNot Nothing Then .IsOther = RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue, Nothing, False, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.ExpenseType.Fields.ISOTHER, True)

			' The asterisk in the caption flags the description field whenever IsOther is True.
			If .IsOther = True Then
				.OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
			Else
				.OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
			End If

			WFSV.IsSuppressEvents = False
			' Reached only when the whole refresh succeeds, so a throw leaves IsDirty unchanged.
			IsDirty = False
			Finally
				WFSV.IsSuppressEvents = False
			End Try
		End With
	End Sub
	Public Sub SetControlInitialValues()

	End Sub
	Public Function Main_PreSave() As Boolean
		With _cfg.Fields

			Dim errorMessages As New List(Of String)()

			' Only the expense amount is checked. With MinValue 0, a value of -5 adds one message
			' and the method returns False; an empty amount passes.
			If .ExpenseAmtTextBox.Value IsNot Nothing AndAlso .ExpenseAmtTextBox.Value < .ExpenseAmtTextBox.MinValue Then
				errorMessages.Add(String.Format("* Expense Amt is less than the minimum value ({0})", .ExpenseAmtTextBox.MinValue))
			End If

			' All messages appear together in one dialog, one per line.
			If errorMessages.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages), False)

			Return (errorMessages.Count = 0)
		End With
	End Function
	Public Function Main_Save() As Boolean
		With _cfg.Fields
			Dim result = RENNONOR.DataLayer.TaxExpense.Save(.TaxExpenseID,
                                                  .TaxReturnID,
                                                  .ExpenseCategoryID,
                                                  .ExpenseTypeIDComboBox.SelectedValue,
                                                  .OtherExpenseTextTextBox.Value,
                                                  .CurrencyIDComboBox.SelectedValue,
                                                  .ExpenseAmtTextBox.Value,
                                                  Nothing,
                                                  Nothing)

			If result.Success Then
				' Storing the returned ID turns a new record into an existing one, so the next
				' save updates it rather than adding another.
				.TaxExpenseID = result.ReturnValue
				IsDirty = False
			Else
				' Only non-validation failures are logged, but every failure shows the user
				' message.
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			End If

			' Copied on success and failure alike, so the configuration reflects the last save
			' attempt.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End With
	End Function
	Public Function Delete() As Boolean
		' Deletes by the current TaxExpenseID; failures are handled as in Main_Save, logging only
		' non-validation errors.
		Dim result = RENNONOR.DataLayer.TaxExpense.Delete(_cfg.Fields.TaxExpenseID, Nothing, Nothing)
		If result.Success Then
			Return True
		Else
			If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
			Call RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			Return False
		End If
	End Function

End Class
End Namespace
