' Drives the tax return's US-travel editor screen: saving, cancelling, keyboard shortcuts, opening
' trip dialogs and turning the screen's data into control permissions. BusinessLogic reads screen
' facts into a State, then permission rules lock or release the answer combo, the add-trip button,
' the save button and the trip grid. CustomMethods.Main_PreSave runs inside MainSaveButton_Click
' before the data binder saves, and it decides through IsCloseOnSave whether a successful save
' closes the dialog or reloads it. Every handler works on one shared Editor.Configuration, which
' holds the fields, the data binder and the dialog form.
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Main.Screens.TaxReturn_USTravel.Editor.Fields

Namespace TaxReturn_USTravel.Editor
Public Class CustomMethods
	Inherits RalnoRo.WinForms.Base.CustomMethods

	''' <summary>
	''' Shared screen configuration; the save flag written here is read back by
	''' BusinessLogic.MainSaveButton_Click.
	''' </summary>
	Private ReadOnly _cfg As Editor.Configuration

	Friend Sub New(config As Editor.Configuration)
		_cfg = config
	End Sub


	''' <summary>
	''' Called from MainSaveButton_Click after the data binder's pre-save and before the actual
	''' save, so the flag set here decides what happens once the save succeeds.
	''' </summary>
	Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

		' Only a selected value of 1 keeps the dialog open after saving, which leads to a reload;
		' every other value lets the save close the dialog with OK.
		If _cfg.Fields.USTravelYNAnswerIDComboBox.SelectedValue = 1 Then
			_cfg.IsCloseOnSave = False
		Else
			_cfg.IsCloseOnSave = True
		End If

		' Always succeeds, so this hook never stops a save on its own.
		Return New CustomMethodSuccess()

	End Function

End Class

Public Class BusinessLogic

	Private ReadOnly _cfg As Editor.Configuration

	Public Sub New(config As Editor.Configuration)
		_cfg = config
	End Sub


	''' <summary>
	''' Opens the trip editor for this return, passing only TaxReturnID, so the new trip is created
	''' under the current return.
	''' </summary>
	Public Sub MAIN_ADDTAXTRIPBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim _fld = _cfg.Fields
		Dim spawnParams = New TaxTrip.Editor.SpawnParameters()
		spawnParams.TaxReturnID = _cfg.Fields.TaxReturnID
		Dim spawnedScreen As ScreenResult = App.MainForm.OpenDialog(GetType(TaxTrip.Editor.Configuration), spawnParams)
		' Reloading would discard unsaved edits on this screen, so it refreshes only when nothing
		' is dirty and the trip dialog was not cancelled, or when it still reports a row-version
		' check.
		If _cfg.DataBinder.IsDirty = False AndAlso (spawnedScreen.Result <> DialogResult.Cancel OrElse spawnedScreen.HasRowVersionValidation) Then
			_cfg.Refresh()
		Else
			'stay as is
		End If

	End Sub

	''' <summary>
	''' Runs every shortcut inside one error guard: a ScreenDataException passes its own messages to
	''' SetAbortAndClose, while any other exception passes only itself.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)

		Dim _fld As Editor.Fields
		Dim _cfg As Editor.Configuration

		Try

			_cfg = Me._cfg
			_fld = _cfg.Fields

			'Key Bindings
			If e.KeyCode = Keys.F7 Then
				' F7 moves focus backwards, because the second argument is false, and F8 moves it
				' forwards.
				_cfg.SelectNextControl(_cfg.Screen().ActiveControl, False)


			ElseIf e.KeyCode = Keys.F8 Then
				_cfg.SelectNextControl(_cfg.Screen().ActiveControl, True)

			ElseIf e.KeyCode = Keys.F12 Then
				_fld.MainSaveButton.Highlight()


			ElseIf e.Alt And e.KeyCode = Keys.S Then
				' Alt+S saves only when the save button is currently Active, so the shortcut
				' cannot bypass the permission rules.
				If _fld.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then
					_fld.MainSaveButton.Select()
					_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
				End If

			ElseIf e.KeyCode = Keys.F11 Then
				_fld.MainCancelButton.Highlight()

			ElseIf e.Alt And e.KeyCode = Keys.C Then
				If _fld.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then
					_fld.MainCancelButton.Select()
					' Alt+C matches the "&Cancel" mnemonic set while the screen is dirty, and it
					' closes the dialog through the same path as the button.
					_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
				End If

			End If

		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing, _
			"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, _
			"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)

		Finally
			If _cfg.IsAbortAndClose Then
				' Any error recorded by the catch blocks ends in a critical-error close of this
				' screen.
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Initialises the grid the first time it is needed, then applies the state rules before any
	''' data is loaded.
	''' </summary>
	Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)

		If _cfg.Fields.Grid.IsInitialised = False Then
			_cfg.Fields.Grid.Initialise()
		End If

		_cfg.BusinessLogic.RefreshState_Grid()

		' Reloads grid data only on the first load, after grid edits, or when the Grid_DATA check
		' fails; otherwise the rows already loaded are kept.
		If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid() = False Then
			_cfg.DataBinder.Refresh_Grid()
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Active
		End If

	End Sub

	Public Sub RefreshState_Grid()

		Try

			Dim _fld As Editor.Fields = _cfg.Fields
			Dim _stt As State = GetState()

			' Clears earlier state restrictions, so a trip added since the last refresh reopens
			' the grid.
			_fld.Grid.ControlPermissions.ResetState()

			If _stt.HasNoTaxTrip Then
				_fld.Grid.ControlPermissions.StatePermissionType = PermissionType.NoAccess
			End If

		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing, _
			"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, _
								  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub


	''' <summary>
	''' Dispatches grid button clicks by name; an unknown name does nothing.
	''' </summary>
	Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

		Dim _fld As Editor.Fields = _cfg.Fields

		Select Case buttonName

			Case "GRID_EDITTAXTRIPBUTTON"

				' Rows without a trip ID are skipped, so nothing opens for an empty row.
				If row.Value(Editor.Fields.Grid_Columns.TaxTripID) IsNot Nothing Then
					Dim spawnParams = New TaxTrip.Editor.SpawnParameters()
					spawnParams.TaxTripID = CType(row.Value(Editor.Fields.Grid_Columns.TaxTripID), Integer?)
					Dim spawnedScreen As ScreenResult = App.MainForm.OpenDialog(GetType(TaxTrip.Editor.Configuration), spawnParams)
					' Unlike the add-trip path, this refresh does not check for unsaved edits on
					' this screen.
					If spawnedScreen.Result <> DialogResult.Cancel OrElse spawnedScreen.HasRowVersionValidation Then
						_cfg.Refresh()
					Else
						'stay as is
					End If
				End If

		End Select

	End Sub

	Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

		Dim _fld As Editor.Fields = _cfg.Fields

		' AndAlso binds tighter than OrElse, so an Active edit button is always enough, while a
		' ReadOnly one counts only when it is neither a data action nor modal.
		If Editor.Fields.Grid_Columns.EditTaxTripButton.ControlPermissions.CurrentPermissionType = PermissionType.Active OrElse Editor.Fields.Grid_Columns.EditTaxTripButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Editor.Fields.Grid_Columns.EditTaxTripButton.IsDataAction = False AndAlso Editor.Fields.Grid_Columns.EditTaxTripButton.ControlPermissions.IsModal = False Then
			Grid_ButtonClick(sender, "GRID_EDITTAXTRIPBUTTON", row)
		End If

	End Sub

	Public Sub USTravelYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try
			Dim _fld As Editor.Fields = _cfg.Fields

			' Any change of answer marks the screen dirty, which in turn enables Save and locks
			' the trip actions.
			_cfg.DataBinder.IsDirty = True

			Main_RefreshControlPermissions(UserInteractionType.Default)

			' Permissions are refreshed before the state rules, so the state restrictions are
			' applied last.
			RefreshState()

		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing, _
			"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, _
								  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub


	''' <summary>
	''' Last dirty flag seen; the modal and data-action block below runs only when the flag changes.
	''' Starting at False, a clean first call skips it.
	''' </summary>
	Private IsDirty_Main_RefreshControlPermissions As Boolean
	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
		Dim modalPermission As PermissionType
		Dim dataActionPermission As PermissionType
		Dim _if As Editor.Fields = _cfg.Fields
		Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
		Dim isValid As Boolean = True

		'BEGIN: Permission settings on form/control level
		If isDirty <> IsDirty_Main_RefreshControlPermissions Then
			IsDirty_Main_RefreshControlPermissions = isDirty

			' Example: the user changes the answer, so isDirty becomes True. Add-trip gets
			' NoAccess and edit-trip gets ReadOnly until the save or refresh.
			If isDirty Then
				modalPermission = PermissionType.ReadOnly
				dataActionPermission = PermissionType.NoAccess
			Else
				modalPermission = PermissionType.Active
				dataActionPermission = PermissionType.Active
			End If

			' ---------- MODAL PERMISSIONS level settings ----------
			If userInteractionType = UserInteractionType.Modal Then
				_if.USTravelYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission
			ElseIf userInteractionType <> RalnoRo.WinForms.Constants.UserInteractionType.Default Then
				If userInteractionType = UserInteractionType.Edit Then
				_if.USTravelYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission
			End If 
			End If
			_if.Main_AddTaxTripButton.ControlPermissions.ModalPermissionType = dataActionPermission

			Editor.Fields.Grid_Columns.EditTaxTripButton.ControlPermissions.ModalPermissionType = modalPermission

		End If

		' isValid is never changed here, so the Save button is Active exactly when the screen is
		' dirty.
		If isDirty AndAlso isValid Then
			_if.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Active
		Else
			_if.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
		End If

		If isDirty = False Then
			' A clean screen keeps the button's default caption; a dirty one shows "&Cancel",
			' which gives the Alt+C mnemonic.
			_if.MainCancelButton.ResetCaption()
		Else
			_if.MainCancelButton.Caption = "&Cancel"
		End If
		_if.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Active

		_if.Grid.ApplyPermissionType()

        'END: Permission settings on form/control level

    End Sub

	''' <summary>
	''' Builds a snapshot of the facts the permission rules need; Add and Edit depend only on
	''' whether TaxReturnID is set.
	''' </summary>
	Protected Function GetState() As State

		Dim _if As Editor.Fields = _cfg.Fields

		' uSTravelYNAnswerID_IsNotYes is true when nothing is selected or the selected row's ISYES
		' is not True. OrElse keeps SelectedDataRow from being read when there is no selection.
		Return New State(
		Add:=_if.TaxReturnID Is Nothing,
		Edit:=_if.TaxReturnID IsNot Nothing,
		hasNoTaxTrip:=ExactMatch(_if.HasTaxTrip, False),
		isNotValidNationality:=ExactMatch(_if.IsNotValidNationality, True),
		taxReturnStatusID_IsFinal:=ExactMatch(_if.TaxReturnStatusID_IsFinal, True),
		uSTravelYNAnswerID_IsNotYes:=((_if.USTravelYNAnswerIDComboBox.SelectedValue Is Nothing) OrElse ((ExactMatch(_if.USTravelYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)) = False)))

    End Function

	Public Sub RefreshState()

		Try

			Dim _fld As Editor.Fields = _cfg.Fields

			' Stored so that CurrentState returns the snapshot the permissions were last built
			' from.
			_currentState = GetState()

			' Resetting first means that restrictions from an earlier state do not carry over once
			' the data changes.
			_fld.MainSaveButton.ControlPermissions.ResetState()
			_fld.USTravelYNAnswerIDComboBox.ControlPermissions.ResetState()
			_fld.Main_AddTaxTripButton.ControlPermissions.ResetState()

			' Rules that hit the same control set the same value, so their order does not matter.
			If _currentState.IsNotValidNationality Then
				_fld.USTravelYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
			End If

			If _currentState.TaxReturnStatusID_IsFinal Then
				_fld.USTravelYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
			End If

			If _currentState.IsNotValidNationality Then
				_fld.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
			End If

			If _currentState.TaxReturnStatusID_IsFinal Then
				_fld.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
			End If

			If _currentState.IsNotValidNationality Then
				_fld.Main_AddTaxTripButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
			End If

			If _currentState.TaxReturnStatusID_IsFinal Then
				_fld.Main_AddTaxTripButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
			End If

			' Adding trips also needs a Yes answer, besides a valid nationality and a return that
			' is not final.
			If _currentState.USTravelYNAnswerID_IsNotYes Then
				_fld.Main_AddTaxTripButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
			End If

			' Nothing takes effect on screen until these three calls.
			_fld.USTravelYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			_fld.Main_AddTaxTripButton.ControlPermissions.ApplyPermissionType()
			_fld.MainSaveButton.ControlPermissions.ApplyPermissionType()

		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing, _
			"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, _
								  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim isValid As Boolean = True

		Dim _fld As Editor.Fields = _cfg.Fields

		' Both the button permission and the data binder's pre-save must pass before the custom
		' hook runs.
		If _fld.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Active AndAlso _cfg.DataBinder.Main_PreSave() Then
			Try
				_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
				If _cfg.CustomMethodResult.Success = False Then
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
					Exit Sub
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\BusinessLogic.vb", System.Reflection.MethodBase.GetCurrentMethod().Name)
				Exit Sub
			End Try
			Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()

			If isSaved And isValid Then
				If _cfg.IsCloseOnSave Then
					Me._cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
				ElseIf Not _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.SpawnParameters.TaxReturnID = _fld.TaxReturnID
					_cfg.Refresh()
				End If
			End If

			If isSaved And isValid Then
				' A reset-on-save refresh clears initialisation but does not copy the return ID.
				If _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End If

		End If

	End Sub

	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim _fld As Editor.Fields = _cfg.Fields

		' Closes with Cancel without checking for unsaved edits; the add-trip and edit-trip paths
		' treat that result as "no refresh".
		Me._cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._cfg.DialogForm.Close()

	End Sub

	''' <summary>
	''' Holds the last snapshot built by RefreshState and is not recomputed when read.
	''' </summary>
	Friend ReadOnly Property CurrentState() As State
		Get
			Return _currentState
		End Get
	End Property

	Private _currentState As State
End Class
End Namespace
