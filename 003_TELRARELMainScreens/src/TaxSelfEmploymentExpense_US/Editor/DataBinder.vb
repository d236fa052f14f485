' Binds the US self-employment expense editor's controls to stored data and writes them back.
' RefreshControls resets the fields on the first pass, calls LoadScreenData to put the record into
' SCREENDATA.CacheItem, and then fills each control. Values come from that record when an expense
' ID exists, or from the spawn parameters and lookups when the entry is new. Main_PreSave checks
' the amount before Main_Save writes the fields and keeps the returned ID, and Delete removes the
' record by that ID. All state is shared through _cfg.Fields, _cfg.SpawnParameters and SCREENDATA.
#Region "Imports"
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
#End Region

Namespace TaxSelfEmploymentExpense_US.Editor
Public Class DataBinder

#Region "Member Variables"

	''' <summary>
	''' Editor configuration used by every method. All reads and writes of Fields, SpawnParameters
	''' and the screen flags go through it.
	''' </summary>
	Private ReadOnly _cfg As Editor.Configuration
	''' <summary>
	''' Cleared on construction, after a refresh that completes and after a successful save. Nothing
	''' in this class sets it to True.
	''' </summary>
	Public Property IsDirty As Boolean = False

#End Region

#Region "New"

	Public Sub New(configuration As Editor.Configuration)

		MyBase.New

		_cfg = configuration

		Me.IsDirty = False

	End Sub

#End Region

#Region "Load Screen Data"

	''' <summary>
	''' With an expense ID, a failed fetch throws ScreenDataException, and so does a result that is
	''' not exactly one row. Without an ID the cache is set to Nothing. Every later read of
	''' CacheItem in RefreshControls is guarded by the same ID check.
	''' </summary>
	Private Sub LoadScreenData()

		With _cfg

			'Load Main Datasource
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then

				Dim cacheItem = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(.Fields.TaxSelfEmploymentExpenseID)
				If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
				If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
				SCREENDATA.CacheItem = cacheItem

			Else

				SCREENDATA.CacheItem = Nothing

			End If

		End With


	End Sub

#End Region

#Region "Refresh Controls"

	Public Sub RefreshControls()

		With _cfg

			'Suppress Events
			WFSV.IsSuppressEvents = True
			Try

			' Runs only before initialisation. Every field is cleared and the ID is then taken
			' from SpawnParameters, so a spawn ID opens that record and a Nothing ID starts a new
			' entry.
			If Not .IsInitialised Then

				.Fields.HasProformaData = False
				.Fields.TaxReturnID = Nothing
				.Fields.TaxSelfEmploymentExpenseID = Nothing

				.Fields.ExpenseAmtTextBox.Value = Nothing
				.Fields.ExpenseTypeIDComboBox.SelectedValue = Nothing
				.Fields.OtherExpenseTextTextBox.Value = Nothing
				.Fields.PriorYearExpenseAmtUSDTextBox.Value = Nothing
				.Fields.IsOther = False
				.Fields.TaxReturnStatusID_IsFinal = False
				.Fields.TaxSelfEmploymentIDComboBox.SelectedValue = Nothing
				.Fields.CurrencyCodeTextBox.Value = Nothing

				.Fields.TaxSelfEmploymentExpenseID = .SpawnParameters.TaxSelfEmploymentExpenseID

			End If

			'Load Screen Data
			LoadScreenData()

			' Checked after loading, so no control is filled for a screen that is closing.
			If .IsAbortAndClose Then

				WFSV.IsSuppressEvents = False
				Exit Sub

			End If

			'Main Datasource
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxSelfEmploymentExpense.Fields.HASPROFORMADATA)
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.TAXRETURNID)
			' The empty Then branch means the spawn TaxReturnID is used only for a new expense on
			' the first pass. Otherwise the loaded or current value stays.
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing OrElse .IsInitialised Then
			Else
				.Fields.TaxReturnID = .SpawnParameters.TaxReturnID
			End If
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.ExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxSelfEmploymentExpense.Fields.EXPENSEAMT)

			' The expense type list is reloaded on every refresh. The combo is initialised before
			' SelectedValue is set so that the selection can match an item in the list.
			SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType.Get(Nothing, Nothing, True, Nothing)
			If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM)
			.Fields.ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, Silos.ExpenseType.Fields.EXPENSETYPEID, Silos.ExpenseType.Fields.EXPENSETYPENAME)
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.ExpenseTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.EXPENSETYPEID)
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.OtherExpenseTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxSelfEmploymentExpense.Fields.OTHEREXPENSETEXT)
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.PriorYearExpenseAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxSelfEmploymentExpense.Fields.PRIORYEAREXPENSEAMTUSD)
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxSelfEmploymentExpense.Fields.ISOTHER)
			' For a new expense with a type selected, IsOther comes from that type's row. With no
			' type selected, it keeps its prior value, which is False on the first pass.
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then
			ElseIf .Fields.ExpenseTypeIDComboBox.SelectedValue Is Nothing Then
			Else
				.Fields.IsOther = RENNONOR.DataLayer.ExpenseType.Get(.Fields.ExpenseTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.ExpenseType.Fields.ISOTHER)
			End If

			' The asterisk in the caption marks the description as required when IsOther is set.
			If .Fields.IsOther Then
				.Fields.OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
			Else
				.Fields.OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
			End If
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxSelfEmploymentExpense.Fields.TAXRETURNSTATUSID_ISFINAL)
			' An existing expense takes the final flag from its own record. A new one reads it
			' from its tax return when a TaxReturnID is known, and otherwise leaves the flag
			' unchanged.
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then
			ElseIf Not .Fields.TaxReturnID Is Nothing Then
				.Fields.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.Fields.TaxReturnID).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
			End If
			' This combo depends on the tax return. With a return, it gets LookupStarred and a
			' list filtered to that return. Without one, it is LockedOut and left uninitialised.
			If Not .Fields.TaxReturnID Is Nothing Then
				.Fields.TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.LookupStarred
				SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.Get(TaxReturnID:=.Fields.TaxReturnID)
				If Not SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM)
				.Fields.TaxSelfEmploymentIDComboBox.Initialize(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Data, Silos.TaxSelfEmployment_USSimpleList.Fields.TAXSELFEMPLOYMENTID, Silos.TaxSelfEmployment_USSimpleList.Fields.BUSINESSFULLNAME)
			Else
				.Fields.TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.LockedOut
			End If
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.TaxSelfEmploymentIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTID)
			' The spawn TaxSelfEmploymentID is applied only for a new expense on the first pass,
			' after the combo has its list.
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing OrElse .IsInitialised Then
			Else
				.Fields.TaxSelfEmploymentIDComboBox.SelectedValue = .SpawnParameters.TaxSelfEmploymentID
			End If
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then .Fields.CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxSelfEmploymentExpense.Fields.CURRENCYCODE)
			' For a new expense, the currency follows the selected self-employment record's
			' currency code.
			If Not .Fields.TaxSelfEmploymentExpenseID Is Nothing Then
			ElseIf Not .Fields.TaxSelfEmploymentIDComboBox.SelectedValue Is Nothing Then
				.Fields.CurrencyCodeTextBox.Value = RENNONOR.DataLayer.TaxSelfEmployment.Get(.Fields.TaxSelfEmploymentIDComboBox.SelectedValue).GetSingleValue(Of String)(Silos.TaxSelfEmployment.Fields.CURRENCYCODE)
			End If

			' IsDirty is reset only when every step finishes. If an exception occurs, IsDirty
			' keeps its value, while Finally still clears suppression.
			WFSV.IsSuppressEvents = False
			Me.IsDirty = False

			Finally
				WFSV.IsSuppressEvents = False
			End Try

		End With

	End Sub

#End Region

#Region "Set Control Initial Values"

	Public Sub SetControlInitialValues()

	End Sub

#End Region

#Region "Save"

	''' <summary>
	''' Null amounts pass. Example: with MinValue 0 and an amount of -5, one message is shown and
	''' False is returned, which stops the save.
	''' </summary>
	Public Function Main_PreSave() As Boolean

		With _cfg

			Dim messages As New List(Of String)

			If Not .Fields.ExpenseAmtTextBox.Value Is Nothing _
			AndAlso .Fields.ExpenseAmtTextBox.Value < .Fields.ExpenseAmtTextBox.MinValue Then
				messages.Add($"* USD Expense Amt is less than the minimum value ({.Fields.ExpenseAmtTextBox.MinValue})")
			End If

			If messages.Count > 0 _
			Then MessageBoxHelper.ShowOK($"{String.Join(vbNewLine, messages)}")

			Return messages.Count = 0

		End With

	End Function

	''' <summary>
	''' A new entry passes Nothing as the ID. On success the ID is replaced with ReturnValue, so
	''' later saves and Delete pass that ID.
	''' </summary>
	Public Function Main_Save() As Boolean

		With _cfg

			Dim result = RENNONOR.DataLayer.TaxSelfEmploymentExpense_US.Save(.Fields.TaxSelfEmploymentExpenseID,
			                                                             .Fields.TaxReturnID,
			                                                             .Fields.TaxSelfEmploymentIDComboBox.SelectedValue,
			                                                             .Fields.ExpenseTypeIDComboBox.SelectedValue,
			                                                             .Fields.OtherExpenseTextTextBox.Value,
			                                                             .Fields.ExpenseAmtTextBox.Value)

			If result.Success Then

				.Fields.TaxSelfEmploymentExpenseID = result.ReturnValue
				Me.IsDirty = False

			Else

				' Validation failures are only shown to the user. Every other failure is also
				' logged.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage)

			End If

			' Copied after both success and failure.
			.HasRowVersionValidation = result.HasRowVersionValidation

			Return result.Success

		End With

	End Function

	''' <summary>
	''' Uses the current ID. Failures are logged and shown the same way as in Main_Save, and neither
	''' the fields nor IsDirty are reset here.
	''' </summary>
	Public Function Delete() As Boolean
		Dim result As ProcResult

		result = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Delete(_cfg.Fields.TaxSelfEmploymentExpenseID)
		If result.Success Then
			Return True
		Else

			'Error - Log and show to user
			If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
			MessageBoxHelper.ShowOK(result.UserErrorMessage)
			Return False

		End If

	End Function

#End Region

End Class
End Namespace
