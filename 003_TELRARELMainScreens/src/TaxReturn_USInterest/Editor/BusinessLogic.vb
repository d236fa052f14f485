' Drives the screen that edits a tax return's US interest answers and lists its US interest
' entries in a grid. Every handler works through the injected configuration object, which supplies
' the fields, the data binder, the dialog form and the refresh and abort services. Dropdown
' changes mark the screen dirty, then recompute modal permissions from the dirty flag and state
' permissions from a freshly built State snapshot, applying them last. Add, edit and save either
' close the dialog or refresh the screen. Handler errors are routed to SetAbortAndClose, and a
' Finally block escalates to ScreenCriticalError once the abort flag is set.
Option Compare Binary
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Structures


Namespace TaxReturn_USInterest.Editor
	Partial Public Class BusinessLogic
		''' <summary>
		''' Injected once and never replaced; every method reads fields, binder and dialog through
		''' it.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Written only by RefreshState, so it holds the snapshot from the most recent refresh
		''' rather than the live control values.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property


		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Opens the add dialog for the current tax return. The screen is refreshed only when it
		''' has no unsaved edits, so pending changes are not overwritten by a reload.
		''' </summary>
		Public Sub MAIN_ADDTAXINTEREST_USBUTTON_Click(sender As Object, e As EventArgs)
			Dim cfg As Fields = _cfg.Fields

			' Spawn the TaxInterest_US form.
			Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxInterest_US.Editor.Configuration), New TaxInterest_US.Editor.SpawnParameters() With {.TaxReturnID = _cfg.Fields.TaxReturnID})

			' A cancelled dialog still forces a refresh when it reports row-version validation,
			' since the underlying rows may have changed anyway.
			If Not _cfg.DataBinder.IsDirty AndAlso (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
				_cfg.Refresh()
			End If
		End Sub

		''' <summary>
		''' Keyboard shortcuts for the screen; every shortcut checks the key independently, so one
		''' key press is tested against all of them in turn.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				Dim cfg As Configuration = _cfg

				' F7 or F8 Direct Tab key navigation
				If e.KeyCode = Keys.F7 Then
					' F7 moves focus backwards and F8 forwards through the tab order.
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
				End If

				' F12 - Show Help
				If e.KeyCode = Keys.F12 Then _cfg.Fields.MainSaveButton.Highlight()

				' ALT+S - Save
				If e.Alt And e.KeyCode = Keys.S Then
					' Alt+S only saves while the save button is enabled; selecting it first moves
					' focus off the current control before the click logic runs with null
					' arguments.
					If cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						cfg.Fields.MainSaveButton.Select()
						cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				End If

				' F11 - Show Help
				If e.KeyCode = Keys.F11 Then _cfg.Fields.MainCancelButton.Highlight()

				' ALT+C - Cancel
				If e.Alt And e.KeyCode = Keys.C Then
					' Alt+C mirrors Alt+S, but CancelButton_Click ignores its arguments and always
					' closes with a Cancel result.
					If cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						cfg.Fields.MainCancelButton.Select()
						cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			Catch eScreenDataException As ScreenDataException
				_cfg.SetAbortAndClose(eScreenDataException, eScreenDataException.Message, eScreenDataException.ParameterText, eScreenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "KeyDown")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "KeyDown")
			Finally
				' Runs on success and on failure, so any handler above that set the abort flag
				' ends in the critical-error path.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Lazily initialises the grid, reapplies its visibility, then rebinds only when the screen
		''' has not finished initialising, the grid holds edits, or its data is no longer valid.
		''' </summary>
		Public Sub RefreshGrids_MainTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
			_cfg.BusinessLogic.RefreshState_Grid()
			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
				_cfg.DataBinder.Refresh_Grid()
				' After a rebind the grid is re-enabled as a dependency; without a rebind its
				' dependency permission is left unchanged.
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If
		End Sub
		''' <summary>
		''' Builds a fresh State rather than using CurrentState, so the grid reflects current values
		''' even before RefreshState has run.
		''' </summary>
		Public Sub RefreshState_Grid()
			Try
				Dim cfg As Fields = _cfg.Fields
				Dim screenState As State = GetState()

				' Clearing earlier state first means the grid becomes visible again once the
				' return does have US interest.
				cfg.Grid.ControlPermissions.ResetState()

				' Tab state
				If screenState.HasNoTaxInterest_US Then cfg.Grid.ControlPermissions.StatePermissionType = PermissionType.NotVisible
			Catch eScreenDataException As ScreenDataException
				_cfg.SetAbortAndClose(eScreenDataException, eScreenDataException.Message, eScreenDataException.ParameterText, eScreenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "RefreshState_Grid")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "RefreshState_Grid")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		''' <summary>
		''' Only the edit button is handled; any other button name falls through the Select with no
		''' effect.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			Dim cfg As Fields = _cfg.Fields

			Select Case buttonName
				Case "GRID_EDITTAXINTEREST_USBUTTON"
					' Clicks in a row's detail tree space carry no TaxInterestID, so the dialog
					' opens only for a real data row.
					If row.Value(Fields.Grid_Columns.TaxInterestID) IsNot Nothing Then ' Has actually clicked on a valid cell in the row, and not in the detail row tree space.
						' Spawn the TaxInterest_US form.
						Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxInterest_US.Editor.Configuration), New TaxInterest_US.Editor.SpawnParameters() With {.TaxInterestID = DirectCast(row.Value(Fields.Grid_Columns.TaxInterestID), Integer?)})

						' If not cancel or does have row version 
						If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
							' Unlike the add button, this refresh does not check the dirty flag.
							_cfg.Refresh()
						End If
					End If
			End Select
		End Sub
		''' <summary>
		''' A double-click behaves as pressing the edit button when that button is enabled, or when
		''' it is read-only but neither a data action nor modal.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			Dim cfg As Fields = _cfg.Fields

			If (Fields.Grid_Columns.EditTaxInterest_USButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) OrElse _
        (Fields.Grid_Columns.EditTaxInterest_USButton.ControlPermissions.CurrentPermissionType = PermissionType.Read_Only AndAlso Not Fields.Grid_Columns.EditTaxInterest_USButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxInterest_USButton.ControlPermissions.IsModal) Then
				Grid_ButtonClick(sender, "GRID_EDITTAXINTEREST_USBUTTON", row)
			End If
		End Sub
		''' <summary>
		''' Any change marks the screen dirty; permissions are then recomputed before state so both
		''' reflect the dirty flag.
		''' </summary>
		Public Sub USInterestForm1099AnswerTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				Dim cfg As Fields = _cfg.Fields

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(UserInteractionType.None)
				RefreshState()
			Catch eScreenDataException As ScreenDataException
				_cfg.SetAbortAndClose(eScreenDataException, eScreenDataException.Message, eScreenDataException.ParameterText, eScreenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "USInterestForm1099AnswerTypeIDComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "USInterestForm1099AnswerTypeIDComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		''' <summary>
		''' Changing the Y/N answer clears the 1099 answer before the screen is marked dirty and
		''' permissions and state are recomputed.
		''' </summary>
		Public Sub USInterestYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				Dim cfg As Fields = _cfg.Fields

				If Not cfg.USInterestYNAnswerIDComboBox.SelectedValue.HasValue Then
					cfg.USInterestForm1099AnswerTypeIDComboBox.SelectedValue = Nothing
				End If
				If cfg.USInterestYNAnswerIDComboBox.SelectedValue.HasValue Then
					' Clear the 1099 answer
					cfg.USInterestForm1099AnswerTypeIDComboBox.SelectedValue = Nothing
				End If

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(UserInteractionType.None)
				RefreshState()
			Catch eScreenDataException As ScreenDataException
				_cfg.SetAbortAndClose(eScreenDataException, eScreenDataException.Message, eScreenDataException.ParameterText, eScreenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "USInterestYNAnswerIDComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "USInterestYNAnswerIDComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' The modal block runs only when the dirty flag differs from the value remembered in
		''' s_isDirty. That static starts False, so a first call on a clean screen leaves the modal
		''' types untouched; the first call after becoming dirty sets edit controls to read-only and
		''' hides the add button.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
			Dim modalEditingDirtyPermissionType As PermissionType
			Dim modalAddTaxInterest_USPermissionType As PermissionType
			Dim cfg As Fields = _cfg.Fields
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim mainSaveButtonIsDirty As Boolean = True
			' Static local, so it survives between calls on this instance and acts as the last
			' dirty flag seen.
			Static s_isDirty As Boolean

			If isDirty <> s_isDirty Then
				s_isDirty = isDirty
				If isDirty <> False Then
					modalEditingDirtyPermissionType = PermissionType.Read_Only
					modalAddTaxInterest_USPermissionType = PermissionType.NotVisible
				Else
					modalEditingDirtyPermissionType = PermissionType.Enabled
					modalAddTaxInterest_USPermissionType = PermissionType.Enabled
				End If

				' With None the two dropdowns keep their modal types, though s_isDirty is still
				' updated above.
				If userInteractionType = UserInteractionType.EditScreen Then
					cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.ModalPermissionType = modalEditingDirtyPermissionType
					cfg.USInterestYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalEditingDirtyPermissionType
				ElseIf userInteractionType = UserInteractionType.None Then
				ElseIf userInteractionType = UserInteractionType.IsGrid Then
					cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.ModalPermissionType = modalEditingDirtyPermissionType
					cfg.USInterestYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalEditingDirtyPermissionType
				End If
				cfg.Main_AddTaxInterest_USButton.ControlPermissions.ModalPermissionType = modalAddTaxInterest_USPermissionType
				' Grid_Columns is reached through the type, not through the cfg instance.
				Fields.Grid_Columns.EditTaxInterest_USButton.ControlPermissions.ModalPermissionType = modalEditingDirtyPermissionType
			End If

			' Controls dependent on the Form Editing status
			If isDirty AndAlso mainSaveButtonIsDirty Then
				cfg.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				cfg.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
			End If

			' Clean screens restore the cancel button's default caption; dirty ones show Cancel
			' with Alt+C as its access key.
			If isDirty = False Then
				cfg.MainCancelButton.ResetCaption()
			Else
				cfg.MainCancelButton.Caption = "&Cancel"
			End If
			cfg.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			' Pushes the new modal settings into the grid, whose edit-button column changed above.
			cfg.Grid.ApplyPermissionType()
		End Sub
#Region "State"
		''' <summary>
		''' Arguments are positional, so their order must match the State constructor. OrElse guards
		''' each SelectedDataRow read, so a row is only read when a value is selected. Example:
		''' VersionNo 3 with no 1099 answer gives the yes-for-all-below-4 flag True; VersionNo 4
		''' with no Y/N answer gives both not-yes flags and the version-4 flag True.
		''' </summary>
		Protected Function GetState() As State
			Dim cfg As Fields = _cfg.Fields

			Return New State(Not cfg.TaxReturnID.HasValue,
			                 cfg.TaxReturnID.HasValue,
			                 ExactMatch(cfg.HasTaxInterest_US, False), ' Tab Entry applies
			                 ExactMatch(cfg.IsNotValidNationality, True), ' black out due to no nationality determined.
			                 ExactMatch(cfg.TaxReturnStatusID_IsFinal, True), ' Black out when complete.
			                 (Not cfg.USInterestForm1099AnswerTypeIDComboBox.SelectedValue.HasValue OrElse ExactMatch((cfg.USInterestForm1099AnswerTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Form1099AnswerType.Fields.ISYESFORALL)), True)) AndAlso LessThan(cfg.VersionNo, 4), ' Case 4866
			                 Not cfg.USInterestYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(cfg.USInterestYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True), ' Case 4878
			                 (Not cfg.USInterestYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(cfg.USInterestYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)) AndAlso GreaterThanOrEqual(cfg.VersionNo, 4), ' Case 4878
			                 GreaterThanOrEqual(cfg.VersionNo, 4), ' Case 4866, Case 4878
			                 ExactMatch(cfg.VersionNo, 1) ' Cannot use form that is no longer valid
			       )
		End Function
		''' <summary>
		''' Resets the four controls, lets each matching rule overwrite a StatePermissionType, then
		''' applies them. Several rules may set the same value, so the result does not depend on
		''' their order. The saved snapshot is what CurrentState exposes.
		''' </summary>
		Public Sub RefreshState()
			Try
				Dim cfg As Fields = _cfg.Fields

				_currentState = GetState()

				' Resetting first stops a restriction from a previous refresh from persisting
				' after its condition clears.
				cfg.MainSaveButton.ControlPermissions.ResetState()
				cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.ResetState()
				cfg.USInterestYNAnswerIDComboBox.ControlPermissions.ResetState()
				cfg.Main_AddTaxInterest_USButton.ControlPermissions.ResetState()

				' Tab state
				If _currentState.IsNotValidNationality Then cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Case 5476 & Case 5889	
				If _currentState.TaxReturnStatusID_IsFinal Then cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Case 5476 & Case 5889
				If _currentState.USInterestYNAnswerID_IsNotYes Then cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Case 4878
				If _currentState.VersionNo_GreaterThanOrEqualTo4 Then cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Case 4866, Case 4878
				If _currentState.VersionNoEquals1 Then cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Cannot use form that is no longer valid

				If _currentState.IsNotValidNationality Then cfg.USInterestYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Case 5476 & Case 5889
				If _currentState.TaxReturnStatusID_IsFinal Then cfg.USInterestYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Case 5476 & Case 5889

				' Save becomes read-only rather than hidden; its visibility is governed separately
				' by the dirty flag.
				If _currentState.IsNotValidNationality Then cfg.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Case 5476 & Case 5889
				If _currentState.TaxReturnStatusID_IsFinal Then cfg.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read_Only ' Case 5476 & Case 5889

				If _currentState.IsNotValidNationality Then cfg.Main_AddTaxInterest_USButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible ' Case 5476 & Case 5889
				If _currentState.TaxReturnStatusID_IsFinal Then cfg.Main_AddTaxInterest_USButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible ' Case 5476 & Case 5889
				If _currentState.USInterestForm1099AnswerTypeID_IsYesForAll_VersionNo_LessThan4 Then cfg.Main_AddTaxInterest_USButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible ' Case 4866
				If _currentState.USInterestYNAnswerID_IsNotYes_VersionGreaterThanOrEqualTo4 Then cfg.Main_AddTaxInterest_USButton.ControlPermissions.StatePermissionType = PermissionType.NotVisible ' Case 4878

				cfg.USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				cfg.USInterestYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				cfg.Main_AddTaxInterest_USButton.ControlPermissions.ApplyPermissionType()
				cfg.MainSaveButton.ControlPermissions.ApplyPermissionType()
			Catch eScreenDataException As ScreenDataException
				_cfg.SetAbortAndClose(eScreenDataException, eScreenDataException.Message, eScreenDataException.ParameterText, eScreenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "RefreshState")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "RefreshState")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
#End Region

		''' <summary>
		''' Save runs only when the button is enabled and the binder's pre-save check passes;
		''' AndAlso skips that check for a disabled button.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			' Allow event to bubble out.
			Dim bubbleEvent As Boolean = True

			Dim cfg As Fields = _cfg.Fields

			If cfg.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then

				Try
					' A custom pre-save step can veto the save, optionally showing its own
					' message.
					_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
					If Not _cfg.CustomMethodResult.Success Then
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						Exit Sub ' Abort the OnSaveButton_Click
					End If
				Catch ex As Exception
					' A throwing custom step is logged and reported, and the save does not
					' proceed.
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USInterest\TaxReturn_USInterest.Editor\BusinessLogic.vb", "MainSaveButton_Click")
					MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
					Exit Sub ' Abort the OnSaveButton_Click
				End Try

				' Main_Save's result decides what follows. Close-on-save ends the modal dialog
				' with OK. Otherwise, without reset-on-save, the screen reinitialises for the same
				' tax return, whose ID is copied into the spawn parameters before the refresh.
				Dim result As Boolean = _cfg.DataBinder.Main_Save()
				If result And bubbleEvent Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.SpawnParameters.TaxReturnID = cfg.TaxReturnID
						_cfg.Refresh()
					End If
				End If

				' Reset-on-save does its own reinitialise and refresh; both statements after Then
				' run only when the condition holds.
				If result And bubbleEvent AndAlso _cfg.IsResetOnSave Then _cfg.IsInitialised = False : _cfg.Refresh()

			End If
		End Sub
		''' <summary>
		''' Always closes with a Cancel result and does not check for unsaved changes.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			Dim cfg As Fields = _cfg.Fields

			_cfg.DialogForm.DialogResult = DialogResult.Cancel
			_cfg.DialogForm.Close()
		End Sub
	End Class
End Namespace
