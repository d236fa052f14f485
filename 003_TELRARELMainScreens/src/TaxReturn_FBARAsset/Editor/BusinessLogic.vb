' Runs an editor screen for a tax return's FBAR asset answers. The screen has four linked yes/no
' combo boxes, a save button and a cancel button, and every control and flag is reached through
' the Configuration in _cfg. Each combo change clears the next combo in the chain ForeignAccount,
' FBARAsset, FBARFiled, FBARFilingReq. It then marks the data binder dirty, refreshes the save and
' cancel permissions and, for all but the last combo, rebuilds the State snapshot. RefreshState
' turns that snapshot into View or editable permissions by resetting, setting and then applying
' them, in that order. Handler errors go to SetAbortAndClose and then to
' MainForm.ScreenCriticalError.
Option Explicit On
Option Infer Off
Option Strict Off

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Windows.Forms

Namespace TaxReturn_FBARAsset.Editor
	Public Class BusinessLogic
		''' <summary>
		''' Every field, the data binder, the dialog form and the save flags are reached through
		''' this configuration, which is set once in the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#Region " State Code "
		''' <summary>
		''' Holds the snapshot from the most recent RefreshState call and is not set until
		''' RefreshState first runs.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(config As Configuration)
			Me._cfg = config
		End Sub
#End Region
		''' <summary>
		''' Select Case True runs only the first matching case. F7 and F8 call SelectNextControl
		''' with False and True, and F12 and F11 only highlight the buttons. Alt+S and Alt+C act
		''' only when the button's current permission is All: they select the button and call its
		''' click handler directly with Nothing arguments. Exceptions from those handlers are caught
		''' here, because the handlers have no Try of their own.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With Me._cfg
					Select Case True
						Case e.KeyCode = Keys.F7
							Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)

						Case e.KeyCode = Keys.F8
							Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)

						Case e.KeyCode = Keys.F12
							Me._cfg.Fields.MainSaveButton.Highlight()

						' In VB, = binds tighter than And, so this reads as e.Alt And (e.KeyCode =
						' Keys.S).
						Case e.Alt And e.KeyCode = Keys.S
							If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.All Then
								.Fields.MainSaveButton.Select()
								.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
							End If

						Case e.KeyCode = Keys.F11
							Me._cfg.Fields.MainCancelButton.Highlight()

						Case e.Alt And e.KeyCode = Keys.C
							If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.All Then
								.Fields.MainCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If

					End Select

				End With
			Catch ex As ScreenDataException
				' A ScreenDataException passes its parameter text and its user-facing message into
				' the abort, while any other exception is passed on its own.
				Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ex)
			Finally
				' Finally also runs after success, so an abort flag that is already set on _cfg
				' still sends the screen to ScreenCriticalError.
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub FBARAssetYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With Me._cfg.Fields
					' The two tests together clear the filed answer whether the asset answer was
					' just set or just removed, so the user must answer it again.
					If Not .FBARAssetYNAnswerIDComboBox.SelectedValue.HasValue Then .FBARFiledYNAnswerIDComboBox.SelectedValue = Nothing
					If .FBARAssetYNAnswerIDComboBox.SelectedValue.HasValue Then .FBARFiledYNAnswerIDComboBox.SelectedValue = Nothing

					' IsDirty is set before Main_RefreshControlPermissions, which reads it to
					' decide whether Save is enabled.
					Me._cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ValueChange)
					' The snapshot is rebuilt because FBARAssetYNAnswerID_IsNotYes decides whether
					' the filed combo can be edited.
					RefreshState()

				End With
			Catch ex As ScreenDataException
				Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub FBARFiledYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With Me._cfg.Fields
					' The filing-required answer is emptied in both cases, because it depends on
					' the filed answer.
					If Not .FBARFiledYNAnswerIDComboBox.SelectedValue.HasValue Then .FBARFilingReqYNAnswerIDComboBox.SelectedValue = Nothing
					If .FBARFiledYNAnswerIDComboBox.SelectedValue.HasValue Then .FBARFilingReqYNAnswerIDComboBox.SelectedValue = Nothing

					Me._cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ValueChange)
					RefreshState()

				End With
			Catch ex As ScreenDataException
				Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		''' <summary>
		''' This is the last combo in the chain. It has no dependent combo to clear and GetState
		''' never reads it, so only the dirty flag and the save and cancel permissions are
		''' refreshed.
		''' </summary>
		Public Sub FBARFilingReqYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With Me._cfg.Fields

					Me._cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ValueChange)

				End With
			Catch ex As ScreenDataException
				Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		Public Sub ForeignAccountYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With Me._cfg.Fields
					' This is the top of the chain: any change empties the asset answer, whose own
					' rule then follows from the rebuilt state.
					If Not .ForeignAccountYNAnswerIDComboBox.SelectedValue.HasValue Then .FBARAssetYNAnswerIDComboBox.SelectedValue = Nothing
					If .ForeignAccountYNAnswerIDComboBox.SelectedValue.HasValue Then .FBARAssetYNAnswerIDComboBox.SelectedValue = Nothing

					Me._cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ValueChange)
					RefreshState()

				End With
			Catch ex As ScreenDataException
				Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		''' <summary>
		''' Only the modal layer of the save and cancel buttons is set here; the state layer for
		''' Save is set in RefreshState. Neither parameter is read.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			With Me._cfg.Fields

#Region " Enable only applicable controls per State. "
				' set each widgets permission (view / edit etc) based on its state (if it has state).
				' variables set here are for performance reasons.
				Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty
				Dim readWritePermission As Boolean = True
				Static isDirtyPreviousValue As Boolean

				If isDirtyPreviousValue <> isDirty Then
					isDirtyPreviousValue = isDirty
				End If

				' readWritePermission is fixed at True, so Save gets All exactly when the binder
				' is dirty and is Disabled otherwise.
				If isDirty AndAlso readWritePermission <> False Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.All
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If

#Region " Enable / Disable the Save and Cancel Buttons "
				If Not isDirty Then
					.MainCancelButton.ResetCaption()
				Else
					' The ampersand makes C the mnemonic, which matches the Alt+C shortcut in
					' KeyDown.
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.All

#End Region

#End Region

			End With
		End Sub

		''' <summary>
		''' The arguments are positional and must match the order of State's constructor. Each combo
		''' argument is True when the combo is empty or the selected row's flag is not True, and
		''' OrElse skips SelectedDataRow when nothing is selected. Example: a ForeignAccount row
		''' with ISYES = True gives False, so the asset combo stays editable. Note that the filed
		''' combo tests ISNO rather than ISYES.
		''' </summary>
		Protected Function GetState() As State
			With Me._cfg.Fields
				Return New State(
					Not .TaxReturnID.HasValue,
					.TaxReturnID.HasValue,
					Not .FBARAssetYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.FBARAssetYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
					Not .FBARFiledYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.FBARFiledYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True),
					Not .ForeignAccountYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.ForeignAccountYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
					GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
					GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
					GeneralHelpers.ExactMatch(.VersionNo, 1)
				)
			End With
		End Function

		Public Sub RefreshState()
			Try
				With Me._cfg.Fields
					' The state is captured once, so every rule below reads the same snapshot.
					Me._currentState = GetState()

#Region " Reset ControlPermissions "
					' set all permissions to their level.
					.MainSaveButton.ControlPermissions.ResetState()
					' Resetting comes before the rules, so a View set under an earlier state does
					' not linger after its condition clears.
					.FBARAssetYNAnswerIDComboBox.ControlPermissions.ResetState()
					.FBARFiledYNAnswerIDComboBox.ControlPermissions.ResetState()
					.FBARFilingReqYNAnswerIDComboBox.ControlPermissions.ResetState()
					.ForeignAccountYNAnswerIDComboBox.ControlPermissions.ResetState()
#End Region

#Region " Enable / Disable controls based on State "
#Region " FBARAssetYNAnswerID "
					'	# - Writeable							Actions
					'	1.	IsNotValidNationality					= False
					'	2.	ForeignAccountYNAnswerID_IsNotYes		= False
					'	3.	TaxReturnStatusID_IsFinal				= False
					If Me._currentState.ForeignAccountYNAnswerID_IsNotYes Then .FBARAssetYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					' Any one true condition is enough. These rules only lower a control to View
					' and never grant more access.
					If Me._currentState.IsNotValidNationality Then .FBARAssetYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					If Me._currentState.TaxReturnStatusID_IsFinal Then .FBARAssetYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
#End Region

#Region " FBARFiledYNAnswerID "
					'	# - Writeable							Actions
					'	1.	IsNotValidNationality					= False
					'	2.	FBARAssetYNAnswerID_IsNotYes			= False
					'	3.	TaxReturnStatusID_IsFinal				= False
					'	4.	VersionNo_EqualsOne						= False
					If Me._currentState.FBARAssetYNAnswerID_IsNotYes Then .FBARFiledYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					' Example: ForeignAccount Yes, FBARAsset Yes, VersionNo 2, a valid nationality
					' and a return that is not final leave this combo at its reset permission. A
					' VersionNo of 1 alone makes it View.
					If Me._currentState.IsNotValidNationality Then .FBARFiledYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					If Me._currentState.TaxReturnStatusID_IsFinal Then .FBARFiledYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					If Me._currentState.VersionNoEquals1 Then .FBARFiledYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
#End Region

#Region " FBARFilingReqYNAnswerID "
					'	# - Writeable							Actions
					'	1.	IsNotValidNationality					= False
					'	2.	FBARFiledYNAnswerID_IsNotNo				= False
					'	3.	TaxReturnStatusID_IsFinal				= False
					'	4.	VersionNo_EqualsOne						= False
					If Me._currentState.FBARFiledYNAnswerID_IsNotNo Then .FBARFilingReqYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					' The filing-required combo is editable only when the filed answer's row has
					' ISNO True and none of the other three conditions holds.
					If Me._currentState.IsNotValidNationality Then .FBARFilingReqYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					If Me._currentState.TaxReturnStatusID_IsFinal Then .FBARFilingReqYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					If Me._currentState.VersionNoEquals1 Then .FBARFilingReqYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
#End Region

#Region " ForeignAccountYNAnswerID "
					'	# - Writeable							Actions
					'	1.	IsNotValidNationality					= False
					'	2.	TaxReturnStatusID_IsFinal				= False
					If Me._currentState.IsNotValidNationality Then .ForeignAccountYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
					If Me._currentState.TaxReturnStatusID_IsFinal Then .ForeignAccountYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
#End Region

#Region " Save Button "
					'	# - Writeable							Actions
					'	1.	IsNotValidNationality					= False
					'	2.	TaxReturnStatusID_IsFinal				= False
					If Me._currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
					' This state rule stacks with the modal Disabled or All from
					' Main_RefreshControlPermissions.
					If Me._currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
#End Region

#End Region

#Region " Set each Button or MakeItemButton to ReadWrite or ReadOnly etc based on the above State code. "
					' Permissions are applied only after every rule has run, so each control is
					' updated once with its final value.
					.FBARAssetYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.FBARFiledYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.FBARFilingReqYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.ForeignAccountYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
#End Region

				End With
			Catch ex As ScreenDataException
				Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ex)
			Finally
				If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
			End Try
		End Sub

		''' <summary>
		''' The permission gate is repeated here because both the button and Alt+S reach this
		''' handler. A False from Main_PreSave stops before any save is attempted.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			' closeOnSave never changes, so the two blocks below depend only on isSaved and the
			' configuration flags.
			Dim closeOnSave As Boolean = True
			With Me._cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.All Then Exit Sub
				If Not Me._cfg.DataBinder.Main_PreSave() Then Exit Sub
				Dim isSaved As Boolean = Me._cfg.DataBinder.Main_Save()
				If isSaved And closeOnSave Then
					' In close-on-save mode the dialog ends with OK. Otherwise, unless reset mode
					' is on, the form is reinitialised for the saved record.
					If Me._cfg.IsCloseOnSave Then
						Me._cfg.DialogForm.DialogResult = DialogResult.OK
					Else
						If Not Me._cfg.IsResetOnSave Then
							' close the form and spawn it again in UPDATE mode.
							Me._cfg.IsInitialised = False
							' The current TaxReturnID is copied into the spawn parameters before
							' Refresh, so the record that was just saved is the one reloaded.
							Me._cfg.SpawnParameters.TaxReturnID = .TaxReturnID
							Me._cfg.Refresh()
						End If
					End If
				End If
				If isSaved And closeOnSave Then
					' Reset mode reinitialises without a TaxReturnID. When IsCloseOnSave and
					' IsResetOnSave are both set, the DialogResult above and this refresh both
					' run.
					If Me._cfg.IsResetOnSave Then
						' refresh the form and create a new entity/record.
						Me._cfg.IsInitialised = False
						Me._cfg.Refresh()
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' DialogResult is set before Close so the caller receives Cancel. No dirty check or prompt
		''' is made here.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With Me._cfg.Fields
				Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
				Me._cfg.DialogForm.Close()
			End With
		End Sub
	End Class
End Namespace
