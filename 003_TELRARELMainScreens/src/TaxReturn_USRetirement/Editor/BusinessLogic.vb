' Handles user actions for the US retirement answer dialog: keyboard shortcuts, changes to the
' answer combo, Save and Cancel, and which controls are enabled or shown. It reaches all shared
' state only through the Configuration it is given, using its Fields, DataBinder and dialog form.
' Event handlers that can fail pass exceptions to SetAbortAndClose and, once the abort flag is
' set, report a critical screen error through MainForm. RefreshState builds a State snapshot from
' the fields and applies it as state permissions, while Main_RefreshControlPermissions sets modal
' permissions from the dirty flag.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_USRetirement.Editor
Public Class BusinessLogic

	Private ReadOnly _cfg As Configuration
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
	''' F7 and F8 move focus backward and forward through tab stops, and F12 and F11 only highlight
	''' Save and Cancel; Alt+S and Alt+C run the click handlers, and only while the button's current
	''' permission is Enabled, so a disabled button cannot be triggered from the keyboard.
	''' </summary>
	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			With _cfg
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
				ElseIf e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
						.Fields.MainSaveButton.Select()
						' Nothing is passed for sender and args because the save handler reads
						' neither.
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			End With
        Catch sdEx As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The binder is marked dirty before permissions are recomputed, so right after a selection
    ''' Save becomes enabled and Cancel shows the "&amp;Cancel" caption.
    ''' </summary>
    Public Sub USRetirementYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With
        Catch sdEx As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

	''' <summary>
	''' Save is enabled only while the binder is dirty. Cancel is always enabled; it shows
	''' "&amp;Cancel" when dirty and goes back to its default caption otherwise. The body uses
	''' neither argument.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
		With _cfg.Fields
			Static lastIsDirty As Boolean
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim reversed As Boolean = True
			If isDirty <> lastIsDirty Then
				lastIsDirty = isDirty
			End If
			If isDirty AndAlso reversed <> False Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
			End If
			If Not isDirty Then
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
		End With
	End Sub

	''' <summary>
	''' Add and Edit are always opposites: Add when TaxReturnID has no value and Edit when it has
	''' one. Each flag field is compared with a nullable True through GeneralHelpers.ExactMatch.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			Return New State(Add:=Not .TaxReturnID.HasValue, Edit:=.TaxReturnID.HasValue, IsNotValidNationality:=GeneralHelpers.ExactMatch(.IsNotValidNationality, New Boolean?(True)), TaxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, New Boolean?(True)))

		End With
	End Function
	''' <summary>
	''' Order matters here. State permissions are reset first, so flags from an earlier refresh do
	''' not carry over. Then either an invalid nationality or a final return sets both the combo and
	''' Save to the Visible state permission. Only after that is the permission applied. The
	''' snapshot is kept in _currentState for CurrentState.
	''' </summary>
	Public Sub RefreshState()
		Try
			With _cfg.Fields
				_currentState = GetState()
				.MainSaveButton.ControlPermissions.ResetState()
				.USRetirementYNAnswerIDComboBox.ControlPermissions.ResetState()
				If _currentState.IsNotValidNationality Then
					.USRetirementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.USRetirementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
				End If
				If _currentState.IsNotValidNationality Then
					.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
				End If

				.USRetirementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
        Catch sdEx As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

	''' <summary>
	''' Runs only while Save is Enabled, and Main_Save runs only if Main_PreSave returns True. After
	''' a successful save with IsCloseOnSave (default True), setting DialogResult to OK ends the
	''' dialog. With both flags False, the screen is reinitialised with the current TaxReturnID in
	''' SpawnParameters. With IsResetOnSave True, it is reinitialised without carrying the ID.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		Dim screenPassed As Boolean = True
		With _cfg.Fields
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
				If _cfg.DataBinder.Main_PreSave() Then
					Dim saveComplete As Boolean = _cfg.DataBinder.Main_Save()
					If saveComplete And screenPassed Then
						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = DialogResult.OK
						Else
							If Not _cfg.IsResetOnSave Then
								' Clearing IsInitialised makes Configuration.Refresh reload the
								' controls from the binder.
								_cfg.IsInitialised = False
								_cfg.SpawnParameters.TaxReturnID = .TaxReturnID
								_cfg.Refresh()
							End If
						End If
					End If
					If saveComplete And screenPassed AndAlso _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Closes with a Cancel result whether or not there are unsaved changes; no confirmation is
	''' asked here.
	''' </summary>
	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
			_cfg.DialogForm.Close()
		End With
	End Sub

End Class

''' <summary>
''' Immutable snapshot of four flags, built by GetState and read by RefreshState.
''' </summary>
Public Structure State


	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property IsNotValidNationality As Boolean
	Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
	Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
		Me.Add = Add
		Me.Edit = Edit
		Me.IsNotValidNationality = IsNotValidNationality
		Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
	End Sub
End Structure

End Namespace
