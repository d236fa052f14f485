' Handles the terms-consent editor's user actions and decides which controls may be used. Key
' presses and control events arrive here and either move focus, mark the data dirty, save or
' cancel. Main_RefreshControlPermissions sets modal permissions from the dirty flag, and
' RefreshState sets state permissions from a State snapshot of the fields. Configuration.Refresh
' calls the two in that order. Every handler sends its exceptions to the configuration's
' abort-and-close path, which shows a critical screen error.
Option Explicit On
Option Infer Off
Option Strict Off

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_TermsConsent.Editor

	Public Class BusinessLogic
		''' <summary>
		''' Shared screen configuration that gives access to Fields, DataBinder, the dialog form and
		''' the save/reset flags.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' The snapshot last taken by RefreshState; it is the default State, with every flag False,
		''' until RefreshState first runs.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#Region "Event Handlers"

		''' <summary>
		''' Keyboard shortcuts: F7 and F8 move focus back and forward, and F12 and F11 highlight
		''' Save and Cancel. Alt+S and Alt+C select the button and run its click handler directly,
		''' but only while that button's current permission is Enabled.
		''' </summary>
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If (e.KeyCode = System.Windows.Forms.Keys.F7) Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) 'Previous Control
					ElseIf (e.KeyCode = System.Windows.Forms.Keys.F8) Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) 'Next Control
					ElseIf (e.KeyCode = System.Windows.Forms.Keys.F12) Then
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.S) Then
						'If Highlighted Then Fire Function
						If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf (e.KeyCode = System.Windows.Forms.Keys.F11) Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.C) Then
						'If Highlighted Then Fire Function
						If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

					End If
				End With
			Catch ex As ScreenDataException
				' A ScreenDataException keeps its parameter text and user message for the error
				' report; any other exception is recorded with no extra detail.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs after either catch, so any failure here ends with the screen's critical
				' error handling.
				If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub TermsConsentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Any change of the answer counts as an edit, so the Save button can become
					' enabled.
					_cfg.DataBinder.IsDirty = True

					'Use Up Events To Refresh The Permissions
					Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "Class Modules"

#Region "Screen State"

		Private _currentState As State

		''' <summary>
		''' Sets the Save button's modal permission to Enabled only while the data binder is dirty,
		''' and to None otherwise. Cancel's modal permission is Enabled in both cases. While dirty,
		''' the Cancel caption reads "&amp;Cancel"; otherwise ResetCaption restores the default.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static wasScreenDirty As Boolean

			With _cfg.Fields
				'Proactively set the modal permissions of the controls bound to database fields
				Dim isScreenDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim canSave As Boolean = True

				If (isScreenDirty <> wasScreenDirty) Then wasScreenDirty = isScreenDirty

				'Set Save Permissions
				If (isScreenDirty AndAlso canSave) Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
				End If

				'Set Cancel Button Caption
				If (isScreenDirty) Then
					.MainCancelButton.Caption = "&Cancel"
				Else
					.MainCancelButton.ResetCaption()
				End If

				'Ensure Cancel Button is always enabled
				.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

			End With
		End Sub

		'State Used For Setting The Permissions
		Protected Function GetState() As State
			With _cfg.Fields

				' Add and Edit are opposites, both taken from whether TaxReturnID has a value. The
				' other two flags come from GeneralHelpers comparisons: the final-status field
				' against True, and VersionNo against 3.
				Return New State(Add:=Not (.TaxReturnID.HasValue), Edit:=.TaxReturnID.HasValue, TaxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True), VersionNo_LessThan3:=GeneralHelpers.LessThan(.VersionNo, 3))
			End With
		End Function

		''' <summary>
		''' Takes a fresh State and clears the earlier state permissions so that old restrictions do
		''' not carry over. It then disables the answer combo box and the Save button when the
		''' return is final or VersionNo is below 3, and applies the result. For example, VersionNo
		''' 2 on a non-final return disables both controls.
		''' </summary>
		Public Sub RefreshState()
			Try
				'Get The Current State
				With _cfg.Fields
					_currentState = GetState()

					'Reset All Control Permissions
					.MainSaveButton.ControlPermissions.ResetState()
					.TermsConsentYNAnswerIDComboBox.ControlPermissions.ResetState()

					'Apply Control Permissions In State Order
					If (_currentState.TaxReturnStatusID_IsFinal) Then
						.TermsConsentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					If (_currentState.VersionNo_LessThan3) Then
						.TermsConsentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					If (_currentState.TaxReturnStatusID_IsFinal) Then
						.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					If (_currentState.VersionNo_LessThan3) Then
						.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					'Apply State Permissions
					.TermsConsentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "Management"

		''' <summary>
		''' Saves only when the Save button's current permission is Enabled and Main_PreSave returns
		''' True. After a successful Main_Save, the default settings (close on save) set
		''' DialogResult to OK. If close on save is off and reset on save is off, the screen
		''' reinitialises for the same TaxReturnID. If reset on save is on, the screen refreshes.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim ok As Boolean = True
			Dim saveSuccessful As Boolean

			With _cfg.Fields
				'We Can Allow All Screens To Save Without Modal Permissions (Reason: Services Can Change Status)
				If (_cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) Then
					'Run The Pre Save Processing On The Data
					If (_cfg.DataBinder.Main_PreSave()) Then
						'Data Is Suitable To Save The Data
						saveSuccessful = _cfg.DataBinder.Main_Save()

						If (saveSuccessful And ok) Then
							If (_cfg.IsCloseOnSave) Then
								'Close
								_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
							ElseIf (Not _cfg.IsResetOnSave) Then
								_cfg.IsInitialised = False
								'Refresh The Current Screen
								_cfg.SpawnParameters.TaxReturnID = .TaxReturnID
								_cfg.Refresh()
							End If

						End If

						'Reset Must Still Run To Refresh Any Related Controls
						If (saveSuccessful And ok AndAlso _cfg.IsResetOnSave) Then
							_cfg.IsInitialised = False

							_cfg.Refresh()
						End If

					End If
				End If
			End With
		End Sub

#End Region

#Region "Cancel"

		''' <summary>
		''' Closes with a Cancel result without checking for unsaved changes.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub

#End Region

#End Region

	End Class

End Namespace
