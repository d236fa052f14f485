' Drives the alimony-paid editor screen of a tax return. It reacts to button clicks, key presses,
' grid actions and combo-box changes, and turns the screen's field values into control
' permissions. All work goes through the shared configuration object, which holds the fields, the
' data binder, the dialog form and the refresh logic. A change to the yes/no combo marks the
' screen dirty, reapplies the dirty-driven permissions and then recomputes the state-driven
' permissions from GetState. Opening the child alimony editor, from the add button or from a grid
' row, refreshes this screen afterwards unless that dialog was cancelled without a row-version
' check.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace TaxReturn_AlimonyPaid.Editor
Public Class BusinessLogic

	''' <summary>
	''' Set once in the constructor; every method reads fields, the data binder and the dialog
	''' through it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Holds the value from the most recent RefreshState call; RefreshState_Grid computes its own
	''' state and does not update it.
	''' </summary>
	Private _currentState As State

	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property


	Public Sub New(ByVal config As Configuration)

		_cfg = config

	End Sub

	Public Sub MAIN_ADDTAXALIMONY_PAIDBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim i = _cfg.Fields
		' Opens the child editor for a new entry, seeded with this return's id. The screen reloads
		' only when it holds no unsaved edits, so pending changes are not discarded. It reloads
		' when the dialog ended with anything but Cancel, or when it ran a row-version check even
		' if cancelled.
		Dim cfg = App.MainForm.OpenDialog(GetType(TaxAlimony_Paid.Editor.Configuration), New TaxAlimony_Paid.Editor.SpawnParameters() With {.TaxReturnID = _cfg.Fields.TaxReturnID})
		If _cfg.DataBinder.IsDirty = False Then
			If cfg.Result <> DialogResult.Cancel OrElse cfg.HasRowVersionValidation Then

				_cfg.Refresh()
			End If
		End If

	End Sub

	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		'F6=118,F7=119,F12=123,ALT+S=83,F11=122,ALT+C=67

		Try
			Dim _dc As Configuration = _cfg
			' KeyCode values are compared as raw numbers: 118 and 119 move focus backwards and
			' forwards from the active control, while 123 and 122 only highlight the save and
			' cancel buttons.
			If e.KeyCode = 118 Then
				_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
			ElseIf e.KeyCode = 119 Then
				_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
			ElseIf e.KeyCode = 123 Then
				_cfg.Fields.MainSaveButton.Highlight()
			ElseIf e.Alt And e.KeyCode = 83 Then
				If _dc.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = 1 Then
					_dc.Fields.MainSaveButton.Select()
					_dc.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
				End If
			ElseIf e.KeyCode = 122 Then
				_cfg.Fields.MainCancelButton.Highlight()
			ElseIf e.Alt And e.KeyCode = 67 Then
				' Same pattern as Alt+S, but the cancel handler closes the dialog without checking
				' any permission itself.
				If _dc.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = 1 Then
					_dc.Fields.MainCancelButton.Select()
					_dc.BusinessLogic.CancelButton_Click(Nothing, Nothing)
				End If

			End If
		Catch ex As ScreenDataException
			'Catches exceptions that occur calling the parent database.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			'Catches any exception not previously handled.
			_cfg.SetAbortAndClose(ex)
		Finally
			'Cancels screens automatically in the event of failure during Load
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try

	End Sub

	Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

		' The grid is initialised lazily on its first refresh, before its state permissions are
		' reset.
		If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

		_cfg.BusinessLogic.RefreshState_Grid()

		' Grid data is reloaded only when the screen is not yet initialised, the grid holds edits,
		' or its cached data is marked invalid; otherwise the existing rows stay. After a reload
		' the grid's dependency permission is set to Edit.
		If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

			_cfg.DataBinder.Refresh_Grid()
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Edit

		End If

	End Sub

	Public Sub RefreshState_Grid()

		Dim i As Fields

		Try

			i = _cfg.Fields

			' Builds a fresh state rather than using CurrentState, so the grid reflects the field
			' values at this moment.
			Dim state As State = GetState()

			' Resetting first clears any earlier Hidden state, so the grid reappears once the
			' state flag turns false.
			i.Grid.ControlPermissions.ResetState()

			If state.HasNoTaxAlimony_Paid Then
				i.Grid.ControlPermissions.StatePermissionType = PermissionType.Hidden
			End If

		Catch ex As ScreenDataException
			'Catches exceptions that occur calling the parent database.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			'Catches any exception not previously handled.
			_cfg.SetAbortAndClose(ex)
		Finally
			'Cancels screens automatically in the event of failure during Load
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
		Dim i = _cfg.Fields
		'================================
		'Capture all clicks from the grid.
		'The row is the grid row object of the parent entity and the parent button.
		'================================

		Select Case buttonName

			Case "GRID_EDITTAXALIMONY_PAIDBUTTON"
				' A row with no id value is ignored, so nothing opens.
				If row.Value(Fields.Grid_Columns.TaxAlimonyID) IsNot Nothing Then
					Dim cfg = App.MainForm.OpenDialog(GetType(TaxAlimony_Paid.Editor.Configuration), New TaxAlimony_Paid.Editor.SpawnParameters() With {.TaxAlimonyID = row.Value(Fields.Grid_Columns.TaxAlimonyID)})
					' Unlike the add button, this reload does not check for unsaved edits on this
					' screen.
					If cfg.Result <> DialogResult.Cancel OrElse cfg.HasRowVersionValidation Then
						_cfg.Refresh()
					End If
				End If

		End Select

	End Sub

	Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
		Dim i = _cfg.Fields

		' A double-click acts as the edit button when that button is editable, or when it is
		' view-only but neither a data action nor modal; with any other permission nothing
		' happens.
		If Fields.Grid_Columns.EditTaxAlimony_PaidButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit OrElse
			(Fields.Grid_Columns.EditTaxAlimony_PaidButton.ControlPermissions.CurrentPermissionType = PermissionType.View AndAlso
			Not Fields.Grid_Columns.EditTaxAlimony_PaidButton.IsDataAction AndAlso
			Not Fields.Grid_Columns.EditTaxAlimony_PaidButton.ControlPermissions.IsModal) Then
			Grid_ButtonClick(sender, "GRID_EDITTAXALIMONY_PAIDBUTTON", row)
		End If

	End Sub

	Public Sub AlimonyPaidYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Try

			Dim i As Fields = _cfg.Fields

			' SET DIRTY - You will definitely require this.
			_cfg.DataBinder.IsDirty = True

			' Must run after IsDirty is set, because it compares that flag with the last one it
			' saw.
			Me.Main_RefreshControlPermissions(UserInteractionType.ComboBoxSelection)

			'The line above ensures that the control you have changed has its permissions applied following a user click or entry.

			Me.RefreshState()


		Catch ex As ScreenDataException
			'Catches exceptions that occur calling the parent database.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			'Catches any exception not previously handled.
			_cfg.SetAbortAndClose(ex)
		Finally
			'Cancels screens automatically in the event of failure during Load
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try

	End Sub

	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
		' Remembers the dirty flag from the previous call on this instance. It starts False, so
		' the block below first runs when the screen turns dirty, not on a clean first call.
		Static _isDirty As Boolean

		Dim AlimonyPaidYNAnswerID_Permission As PermissionType
		Dim Main_AddTaxAlimony_PaidButton_Permission As PermissionType

		Dim i As Fields = _cfg.Fields

		Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
		' Always True here, so the save button's permission depends only on the dirty flag.
		Dim isValid As Boolean = True

		'Only process the controls when the dirty flag has changed to improve performance.

		If IsDirty <> _isDirty Then

			_isDirty = IsDirty

			' Example: going from clean to dirty gives the combo and the grid edit button View and
			' hides the add button; going from dirty back to clean makes all three Edit.
			If IsDirty Then
				AlimonyPaidYNAnswerID_Permission = PermissionType.View
				Main_AddTaxAlimony_PaidButton_Permission = PermissionType.Hidden
			Else
				AlimonyPaidYNAnswerID_Permission = PermissionType.Edit
				Main_AddTaxAlimony_PaidButton_Permission = PermissionType.Edit
			End If

			Select Case userInteractionType
				Case UserInteractionType.Modal
					i.AlimonyPaidYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = AlimonyPaidYNAnswerID_Permission
				' A combo selection leaves the combo's own modal permission unchanged, so the
				' control being edited is not switched to view-only; interaction types not listed
				' behave the same way.
				Case UserInteractionType.ComboBoxSelection

				Case UserInteractionType.Init
					i.AlimonyPaidYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = AlimonyPaidYNAnswerID_Permission
			End Select
			i.Main_AddTaxAlimony_PaidButton.ControlPermissions.ModalPermissionType = Main_AddTaxAlimony_PaidButton_Permission

			Fields.Grid_Columns.EditTaxAlimony_PaidButton.ControlPermissions.ModalPermissionType = AlimonyPaidYNAnswerID_Permission

		End If

		' Save is offered only while there are unsaved edits.
		If IsDirty AndAlso isValid Then
			i.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
		Else
			i.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
		End If

		' While dirty, the cancel button gets an explicit caption with C as its access key;
		' otherwise its default caption is restored.
		If IsDirty Then
			i.MainCancelButton.Caption = "&Cancel"
		Else
			i.MainCancelButton.ResetCaption()
		End If

		i.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

		i.Grid.ApplyPermissionType()

	End Sub

	Protected Function GetState() As State

		Dim _f As Fields = _cfg.Fields

		' Each flag is an exact comparison against True or False through ExactMatch. The second
		' flag is true when no answer is selected or when the selected row's ISYES column is not
		' True; a row with ISYES False and an empty selection both give true. TaxReturnID presence
		' is passed twice, once negated.
		Return New State(_f.TaxReturnID.HasValue = False,
						_f.AlimonyPaidYNAnswerIDComboBox.SelectedValue.HasValue = False OrElse GeneralHelpers.ExactMatch(_f.AlimonyPaidYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True) = False,
						_f.TaxReturnID.HasValue,
						GeneralHelpers.ExactMatch(_f.HasTaxAlimony_Paid, False),
						GeneralHelpers.ExactMatch(_f.IsNotValidNationality, True),
						GeneralHelpers.ExactMatch(_f.TaxReturnStatusID_IsFinal, True))

	End Function

	Public Sub RefreshState()

		Dim i As Fields

		Try
			i = _cfg.Fields
			_currentState = GetState()

			' The three controls' state permissions are cleared first so that restrictions from an
			' earlier state do not linger. Each rule below only tightens them, and repeated rules
			' set the same value, so their order does not matter.
			i.MainSaveButton.ControlPermissions.ResetState()
			i.AlimonyPaidYNAnswerIDComboBox.ControlPermissions.ResetState()
			i.Main_AddTaxAlimony_PaidButton.ControlPermissions.ResetState()
			If _currentState.IsNotValidNationality Then
				i.AlimonyPaidYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.TaxReturnStatusID_IsFinal Then
				i.AlimonyPaidYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.IsNotValidNationality Then
				i.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.TaxReturnStatusID_IsFinal Then
				i.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			' The add button is hidden unless the answer is yes, and also for an invalid
			' nationality or a final return.
			If _currentState.AlimonyPaidYNAnswerID_IsNotYes Then
				i.Main_AddTaxAlimony_PaidButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
			End If
			If _currentState.IsNotValidNationality Then
				i.Main_AddTaxAlimony_PaidButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
			End If
			If _currentState.TaxReturnStatusID_IsFinal Then
				i.Main_AddTaxAlimony_PaidButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
			End If

			' Nothing changes on screen until the permissions are applied, which happens only
			' after every rule has been set.
			i.AlimonyPaidYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			i.Main_AddTaxAlimony_PaidButton.ControlPermissions.ApplyPermissionType()
			i.MainSaveButton.ControlPermissions.ApplyPermissionType()

		Catch ex As ScreenDataException
			'Catches exceptions that occur calling the parent database.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			'Catches any exception not previously handled.
			_cfg.SetAbortAndClose(ex)
		Finally
			'Cancels screens automatically in the event of failure during Load
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		'Captures the data save event and allows custom logic to execute during the save event.
		'To Include Custom Code Use the CustomMethods.Main_PreSave and return False if you want to abort the save.

		Dim preSaveValidated As Boolean = True
		Dim i As Fields = _cfg.Fields

		' Save runs only while the button is editable, which Main_RefreshControlPermissions grants
		' only when the screen is dirty; the data binder's Main_PreSave must also return True.
		If i.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
			If _cfg.DataBinder.Main_PreSave Then
				Try
					'Calls custom method if the developer has included custom action in their custom method file.
					_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
					' A failed custom pre-save stops the save, and shows its message only if it
					' supplied one.
					If _cfg.CustomMethodResult.Success = False Then
						If _cfg.CustomMethodResult.HasMessage Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
						End If
						Return
					End If
				Catch ex As Exception
					' An exception from the pre-save is logged and reported, and the save is
					' abandoned.
					MainForm.LogCustomMethodException(ex)
					' The shown text joins the fixed prefix and phrase, two line breaks, then the
					' exception message.
					MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
					Return
				End Try
				Dim ok As Boolean = _cfg.DataBinder.Main_Save
				' preSaveValidated is never set False here, so only the save result decides.
				If ok And preSaveValidated Then
					' After a successful save, the dialog closes with OK when it is set to close
					' on save. Otherwise, without reset, the screen reloads for the same return by
					' copying its TaxReturnID into the spawn parameters.
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf _cfg.IsResetOnSave = False Then
						_cfg.IsInitialised = False
						_cfg.SpawnParameters.TaxReturnID = i.TaxReturnID
						_cfg.Refresh()
					End If
				End If
				' With reset on save, the screen reloads from its existing spawn parameters
				' instead of the saved return's id. This also runs after the close branch above
				' when both flags are set.
				If ok And preSaveValidated AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If

			End If
		End If

	End Sub
	Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Dim i As Fields = _cfg.Fields

		' The result is set before closing so that the caller sees Cancel; the openers in this
		' file then skip their reload unless a row-version check ran.
		_cfg.DialogForm.DialogResult = DialogResult.Cancel
		_cfg.DialogForm.Close()

	End Sub

End Class
End Namespace
