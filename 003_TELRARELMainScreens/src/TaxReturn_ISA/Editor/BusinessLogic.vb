' Runs an editor dialog for a tax return's ISA answer, ISA type and notes: keyboard shortcuts,
' reactions to edits, the Save and Cancel buttons, and read-only rules built from a snapshot of
' field values. An edit marks the data binder dirty and then calls Main_RefreshControlPermissions,
' which sets the buttons' modal permissions from that flag. The combo-box handlers also call
' RefreshState, which rebuilds the State snapshot through GetState and applies state permissions.
' Save runs PreSave and then Save on the data binder, and then closes the dialog or refreshes the
' configuration. KeyDown, the change handlers and RefreshState pass exceptions to the
' configuration's abort-and-close and then to the main form's critical-error handler.
#Region " Imports "

Imports Telerik.WinControls.UI
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Structures.EventArgs.CacheItemEventArgs
Imports TELRAREL.Common.Structures.CacheItemException
Imports TELRAREL.Common.Structures.ScreenDataException
Imports TELRAREL.Common.Security.Constants
Imports TELRAREL.Common.Security.ApplicationPermissions
Imports TELRAREL.Common.Security.ApplicationPermissions.Screens
Imports TELRAREL.Common.Security.ApplicationPermissions.Screens.ItemRelationshipTypes
Imports RalnoRo.WinForms.Security.PermissionType
Imports RalnoRo.WinForms.Structures.WindowsControls.EventArgs.ButtonEventArgs
Imports RalnoRo.WinForms.Extensions.ControlExtensions

#End Region 'Imports

Namespace TaxReturn_ISA.Editor

#Region "State"

#End Region 'State

''' <summary>
''' Contains the business logic for this screen.
''' </summary>
Public Class BusinessLogic
	''' <summary>
	''' Shared screen configuration, set once in the constructor; it supplies the fields, data
	''' binder, dialog form, spawn parameters and abort flag used throughout.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Last snapshot built by RefreshState; it stays Nothing until RefreshState first runs.
	''' </summary>
	Private _currentState As State


#Region " Properties "


	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property


#End Region 'Properties

#Region " Constructors "

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

#End Region 'Constructors

#Region " Methods "

	''' <summary>
	''' Processes any specific keys that have been pressed
	''' </summary>
	Public Sub KeyDown(ByVal e As KeyEventArgs)
		Try
			With _cfg

				' F7 moves focus backward and F8 moves it forward from the active control, since
				' the second argument of SelectNextControl is the forward flag.
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)
				ElseIf e.KeyCode = Keys.F12 Then
					' F12 and F11 only highlight their buttons; Alt+S and Alt+C act, and only
					' while the button's current permission is Full.
					Call _cfg.Fields.MainSaveButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Full Then
						_cfg.Fields.MainSaveButton.Select()
						' Goes through the configuration's BusinessLogic with Nothing for sender
						' and args, which the click handlers never read.
						_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					Call _cfg.Fields.MainCancelButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Full Then
						_cfg.Fields.MainCancelButton.Select()
						_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If

			End With 'data
		Catch ex As ScreenDataException
			' A ScreenDataException carries parameter text and a user message; any other exception
			' is passed on its own.
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			' The flag is checked even when nothing was thrown here, so an abort already set on
			' the configuration is also escalated to the main form.
			If _cfg.IsAbortAndClose Then
				Call TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#Region "Data Control Events"

	''' <summary>
	''' Processes any updates to the control and it's related children
	''' </summary>
	Public Sub ISANotesTextBox_TextChanged(sender as Object, e as EventArgs)
		Try
			With _cfg.Fields

				' The notes text does not feed GetState, so this handler refreshes the button
				' permissions but not the state.
				_cfg.DataBinder.IsDirty = true
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)
			End With
		Catch ex As ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				Call TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub


	''' <summary>
	''' Processes any updates to the control and it's related children
	''' </summary>
	Public Sub ISATypeIDComboBox_SelectedValueChanged(sender as Object, e as EventArgs)
		Try
			With _cfg.Fields

				' Both branches clear the notes, so any change of type, including clearing it,
				' empties the notes box.
				If not .ISATypeIDComboBox.SelectedValue.HasValue Then
					.ISANotesTextBox.Value = nothing
				End If


				If .ISATypeIDComboBox.SelectedValue.HasValue Then
					.ISANotesTextBox.Value = nothing
				End If


				_cfg.DataBinder.IsDirty = true
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)
				' The selected type's cash flag decides whether notes are read-only, so the state
				' is rebuilt after every type change.
				Me.RefreshState()
			End With
		Catch ex As ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				Call TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub


	''' <summary>
	''' Processes any updates to the control and it's related children
	''' </summary>
	Public Sub ISAYNAnswerIDComboBox_SelectedValueChanged(sender as Object, e as EventArgs)
		Try
			With _cfg.Fields

				' Any change of answer, including clearing it, resets the ISA type selection.
				If not .ISAYNAnswerIDComboBox.SelectedValue.HasValue Then
					.ISATypeIDComboBox.SelectedValue = nothing
				End If


				If .ISAYNAnswerIDComboBox.SelectedValue.HasValue Then
					.ISATypeIDComboBox.SelectedValue = nothing
				End If


				_cfg.DataBinder.IsDirty = true
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)
				' The answer's yes flag decides whether the type combo is read-only.
				Me.RefreshState()
			End With
		Catch ex As ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				Call TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub


#End Region 'Data Control Events

#Region " Form Methods "

	''' <summary>
	'''  Refreshes the state of controls
	''' </summary>
	Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
		With _cfg.Fields

			Static isDirty As Boolean
			Dim newIsDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim doProcess As Boolean = True

			If Not isDirty = newIsDirty Then
				isDirty = newIsDirty
			End If

			' Save gets Full modal permission only while the data is dirty; for example, right
			' after loading it is NoAccess, and after one edit it becomes Full.
			If newIsDirty AndAlso doProcess Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = Full
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = NoAccess
			End If

			If Not newIsDirty Then
				' A clean screen shows the Cancel button's default caption, and a dirty one shows
				' "&Cancel".
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If

			' Cancel stays usable whatever the dirty state.
			.MainCancelButton.ControlPermissions.ModalPermissionType = Full

		End With
	End Sub

#End Region 'Form Methods

#Region "State"

	Protected Function GetState() As State
		Dim data As Fields = _cfg.Fields

		' New and initialised are exact opposites, both decided by whether TaxReturnID has a
		' value.
		Dim main_IsNew As Boolean = Not data.TaxReturnID.HasValue
		Dim main_IsInitialised As Boolean = data.TaxReturnID.HasValue
		' True when no type is selected or the selected row's ISCASH is True, so notes are
		' editable only under a non-cash type.
		Dim iSATypeID_IsCash As Boolean = Not data.ISATypeIDComboBox.SelectedValue.HasValue OrElse ExactMatch(data.ISATypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ISAType.Fields.ISCASH), True)
		' True when no answer is selected or the selected row's ISYES is not True; the type can be
		' chosen only after a yes answer.
		Dim iSAYNAnswerID_IsNotYes As Boolean = Not data.ISAYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(data.ISAYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)
		Dim isNotValidNationality As Boolean = ExactMatch(data.IsNotValidNationality, True)
		Dim taxReturnStatusID_IsFinal As Boolean = ExactMatch(data.TaxReturnStatusID_IsFinal, True)
		' A version of 2 or more locks every editable control, for example when editing version 2
		' of a return.
		Dim versionNo_GreaterThan1 As Boolean = GreaterThan(data.VersionNo,1)

		Return New State(main_IsNew, main_IsInitialised, iSATypeID_IsCash, iSAYNAnswerID_IsNotYes, isNotValidNationality, taxReturnStatusID_IsFinal, versionNo_GreaterThan1)
	End Function

	''' <summary>
	''' Refreshes the state framework
	''' </summary>
	Public Sub RefreshState()
		Try
			With _cfg.Fields
				' The snapshot is taken once, so every rule below reads the same values.
				_currentState = GetState()

				' Resetting comes first because the rules below only set ReadOnly and never clear
				' it.
				Call .MainSaveButton.ControlPermissions.ResetState()
				Call .ISANotesTextBox.ControlPermissions.ResetState()
				Call .ISATypeIDComboBox.ControlPermissions.ResetState()
				Call .ISAYNAnswerIDComboBox.ControlPermissions.ResetState()
				' Notes lock under a cash type, invalid nationality, final status or a version
				' above 1; the type combo locks under a non-yes answer or the last three; the
				' answer combo and Save lock only under the last three.
				If _currentState.ISATypeID_IsCash Then
					.ISANotesTextBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.IsNotValidNationality Then
					.ISANotesTextBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.ISANotesTextBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.VersionNo_GreaterThan1 Then
					.ISANotesTextBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.ISAYNAnswerID_IsNotYes Then
					.ISATypeIDComboBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.IsNotValidNationality Then
					.ISATypeIDComboBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.ISATypeIDComboBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.VersionNo_GreaterThan1 Then
					.ISATypeIDComboBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.IsNotValidNationality Then
					.ISAYNAnswerIDComboBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.ISAYNAnswerIDComboBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.VersionNo_GreaterThan1 Then
					.ISAYNAnswerIDComboBox.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.IsNotValidNationality Then
					.MainSaveButton.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.MainSaveButton.ControlPermissions.StatePermissionType = [ReadOnly]
				End If
				If _currentState.VersionNo_GreaterThan1 Then
					.MainSaveButton.ControlPermissions.StatePermissionType = [ReadOnly]
				End If

				' Applied after every rule so each control gets its combined result once; the
				' Cancel button is not reset or applied here.
				Call .ISANotesTextBox.ControlPermissions.ApplyPermissionType()
				Call .ISATypeIDComboBox.ControlPermissions.ApplyPermissionType()
				Call .ISAYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				Call .MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With 'data
		Catch ex As ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				Call TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region 'State

#Region " Buttons "

	''' <summary>
	''' Saves the data and closes or refreshes the dialog
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		' shouldClose stays True, so the outcome depends only on isSaved and the configuration's
		' close and reset flags.
		Dim shouldClose As Boolean = True
		With _cfg.Fields
			' AndAlso keeps PreSave from running when Save lacks Full permission; a False PreSave
			' skips the save entirely.
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = Full AndAlso _cfg.DataBinder.Main_PreSave() Then
				Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()
				If isSaved And shouldClose Then
					' With IsCloseOnSave the OK result ends the dialog; with neither flag the
					' screen reloads on the saved ID; with IsResetOnSave the second block reloads
					' without copying the ID.
					If _cfg.IsCloseOnSave Then
						'Close the dialog
						_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						'Now we have saved update the caches
						_cfg.IsInitialised = False
						' Copying the ID into the spawn parameters makes the refresh reload the
						' record the fields now identify.
						_cfg.SpawnParameters.TaxReturnID = .TaxReturnID
						_cfg.Refresh()
					End If
				End If

				' When IsCloseOnSave and IsResetOnSave are both set, the OK result is set and this
				' reset refresh also runs.
				If isSaved And shouldClose Then
					If _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If

			End If 'shouldsave

		End With 'data
	End Sub

	''' <summary>
	''' Cancels out of the dialog
	''' </summary>
	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields

			'Close the dialog
			_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
			' No IsDirty check is made before closing.
			_cfg.DialogForm.Close()

		End With 'data
	End Sub

#End Region 'Buttons


#End Region 'Methods

End Class 'BusinessLogic

End Namespace 'TELRAREL.Main.Screens.TaxReturn_ISA.Editor
