' Loads one tax property expense record into the editor's fields and combo boxes, validates and
' saves those values back through the data layer, and deletes the record. RefreshControls drives
' loading. LoadScreenData places the record in the shared SCREENDATA cache, and the combo lists
' are filled in dependency order: tax return, then property, then currency and expense type. A new
' record takes its starting values from the spawn parameters instead of the cache. Main_PreSave
' returns False when the amount is below its minimum, so a caller can stop before Main_Save.
' _cfg.Fields holds the record ID that every method reads.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxPropertyExpense.Editor

Public Class DataBinder

	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Cleared by the constructor, by RefreshControls and by a successful Main_Save; nothing in
	''' this class sets it True.
	''' </summary>
	Public Property IsDirty As Boolean = False


	Public Sub New(ByVal configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub

#Region " Load Screen Data Methods "


	''' <summary>
	''' Throws ScreenDataException when the fetch fails or does not return exactly one row. With no
	''' ID the cache item is cleared, so a new record never reads a previously loaded row.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields
			If .TaxPropertyExpenseID IsNot Nothing Then
				Dim ci As Framework.CacheItem = RENNONOR.DataLayer.TaxPropertyExpense.Get(.TaxPropertyExpenseID, Nothing)
				If Not ci.Success Then Throw New Structures.ScreenDataException(ci, False, False)
				If Not ci.IsSingleRow Then Throw New Structures.ScreenDataException(ci, True, False)
				SCREENDATA.CacheItem = ci
			Else
				SCREENDATA.CacheItem = Nothing
			End If

		End With
	End Sub


#End Region

#Region " Screen Routines "


	Public Sub RefreshControls()
		With _cfg.Fields

			' Suppresses control events while values are set from code; it is turned back on at
			' the abort exit and at the end.
			WFSV.IsSuppressEvents = True

			' Only on the first refresh are all fields cleared and the record ID taken from the
			' spawn parameters.
			If Not _cfg.IsInitialised Then
				.HasProformaData = False
				.TaxPropertyExpenseID = Nothing
				.TaxReturnID = Nothing
				.ExpenseAmtTextBox.Value = Nothing
				.OtherExpenseTextTextBox.Value = Nothing
				.PriorYearExpenseAmtUSDTextBox.Value = Nothing
				.TaxReturnStatusID_IsFinal = False
				.TaxPropertyIDComboBox.SelectedValue = Nothing
				.CurrencyIDComboBox.SelectedValue = Nothing
				.ExpenseTypeIDComboBox.SelectedValue = Nothing

				' This must come after the clearing above, which sets the ID to Nothing.
				.TaxPropertyExpenseID = _cfg.SpawnParameters.TaxPropertyExpenseID 'Do last
			End If

			LoadScreenData()
			' If the configuration flags an abort, events are re-enabled and none of the controls
			' are filled.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			If .TaxPropertyExpenseID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPropertyExpense.Fields.HASPROFORMADATA, True)
			If .TaxPropertyExpenseID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPropertyExpense.Fields.TAXRETURNID, True) 'Gets overwritten below in new record
			' For a new record the tax return comes from the spawn parameters only on the first
			' refresh; later refreshes keep the value already held.
			If .TaxPropertyExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
			If .TaxPropertyExpenseID IsNot Nothing Then .ExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxPropertyExpense.Fields.EXPENSEAMT, True)
			If .TaxPropertyExpenseID IsNot Nothing Then .OtherExpenseTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxPropertyExpense.Fields.OTHEREXPENSETEXT, True)
			If .TaxPropertyExpenseID IsNot Nothing Then .PriorYearExpenseAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxPropertyExpense.Fields.PRIORYEAREXPENSEAMTUSD, True)
			If .TaxPropertyExpenseID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPropertyExpense.Fields.TAXRETURNSTATUSID_ISFINAL, True)
			' A new record has no cached row, so the final-status flag is read from its tax return
			' instead.
			If .TaxPropertyExpenseID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)

			' The property list is filtered by tax return; without one, the combo is marked
			' Enabled and is not initialised.
			If .TaxReturnID IsNot Nothing Then
				'Lets dependency control know we are going to populate this control
				.TaxPropertyIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Initialising
				SCREENDATA.TaxPropertyIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxProperty_SimpleList.Get(Nothing, .TaxReturnID, True, False, Nothing)
				If Not SCREENDATA.TaxPropertyIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.TaxPropertyIDComboBox_CACHEITEM, False, False)
				.TaxPropertyIDComboBox.Initialize(SCREENDATA.TaxPropertyIDComboBox_CACHEITEM.Data, DAL.Silos.TaxProperty_SimpleList.Fields.TAXPROPERTYID, DAL.Silos.TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS)
			Else 'Not dependent on foreign key
				.TaxPropertyIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			End If

			If .TaxPropertyExpenseID IsNot Nothing Then .TaxPropertyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPropertyExpense.Fields.TAXPROPERTYID, True)
			' A new record preselects the property passed in the spawn parameters on first load.
			If .TaxPropertyExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxPropertyIDComboBox.SelectedValue = _cfg.SpawnParameters.TaxPropertyID

			' The currency list is unfiltered and is reloaded on every refresh.
			.CurrencyIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Initialising
			SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
			If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
			.CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, DAL.Silos.Currency.Fields.CURRENCYID, DAL.Silos.Currency.Fields.CURRENCYCODE)

			If .TaxPropertyExpenseID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPropertyExpense.Fields.CURRENCYID, True)
			' A new record defaults its currency to the selected property's currency.
			If .TaxPropertyExpenseID Is Nothing AndAlso .TaxPropertyIDComboBox.SelectedValue IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = RENNONOR.DataLayer.TaxProperty_SimpleList.Get(.TaxPropertyIDComboBox.SelectedValue, Nothing, False, False, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.TaxProperty_SimpleList.Fields.CURRENCYID, True)

			' This runs after the property selection above, because the expense types are looked
			' up for that property.
			If .TaxPropertyIDComboBox.SelectedValue IsNot Nothing Then
				'Lets dependency control know we are going to populate this control
				.ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Initialising
				SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType_ByTaxProperty.Get(.TaxPropertyIDComboBox.SelectedValue)
				If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM, False, False)
				.ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, DAL.Silos.ExpenseType_ByTaxProperty.Fields.EXPENSETYPEID, DAL.Silos.ExpenseType_ByTaxProperty.Fields.EXPENSETYPENAME)
			Else 'Not dependent on foreign key
				.ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			End If

			' An existing record gets its saved expense type selected; a new record gets no
			' default.
			If .TaxPropertyExpenseID IsNot Nothing Then .ExpenseTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPropertyExpense.Fields.EXPENSETYPEID, True)

			WFSV.IsSuppressEvents = False

			' Cleared after every value set from code, so the freshly loaded screen counts as
			' unchanged.
			IsDirty = False

		End With
	End Sub


	Public Sub SetControlInitialValues()
		With _cfg.Fields

		End With
	End Sub


#End Region

#Region " Save Data Methods "


	''' <summary>
	''' A null amount passes. For example, with MinValue 0 and Value -5, the user sees "* Expense
	''' Amt is less than the minimum value (0)" and False is returned.
	''' </summary>
	Public Function Main_PreSave() As Boolean
		With _cfg.Fields
			Dim msgs As New List(Of String)
			If .ExpenseAmtTextBox.Value IsNot Nothing AndAlso .ExpenseAmtTextBox.Value < .ExpenseAmtTextBox.MinValue Then msgs.Add(String.Format("* Expense Amt is less than the minimum value ({0})", .ExpenseAmtTextBox.MinValue))
			If msgs.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, msgs), False)
			Return msgs.Count = 0
		End With
	End Function


	Public Function Main_Save() As Boolean
		With _cfg.Fields

			' A new record passes a Nothing ID. The returned ID is stored below, so the next save
			' goes to the same row.
			Dim result As Framework.ProcResult = RENNONOR.DataLayer.TaxPropertyExpense.Save(.TaxPropertyExpenseID, .TaxPropertyIDComboBox.SelectedValue, .ExpenseTypeIDComboBox.SelectedValue, .OtherExpenseTextTextBox.Value, .CurrencyIDComboBox.SelectedValue, .ExpenseAmtTextBox.Value, Nothing, Nothing)
			If result.Success Then
				.TaxPropertyExpenseID = result.ReturnValue
				IsDirty = False
			Else
				' Only non-validation failures are logged, but every failure is shown to the user.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			End If

			' Recorded whether or not the save succeeded.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation

			Return result.Success
		End With
	End Function


#End Region

#Region " Delete Methods "


	Public Function Delete() As Boolean
			' Deletes by the current record ID with the same error handling as Main_Save, but
			' leaves the ID and IsDirty unchanged.
			Dim result As Framework.ProcResult = RENNONOR.DataLayer.TaxPropertyExpense.Delete(_cfg.Fields.TaxPropertyExpenseID, Nothing, Nothing)
			If result.Success Then
				Return True
			Else
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				Return False
			End If
	End Function


#End Region

End Class

End Namespace
