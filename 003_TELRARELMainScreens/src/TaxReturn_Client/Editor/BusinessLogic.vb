' Drives a tax-return personal-details editor dialog through the Configuration object passed to
' the constructor, which supplies the fields, data binder, dialog form, custom hooks and flags.
' Keyboard shortcuts move focus, highlight buttons or invoke save and cancel. Every input change
' marks the binder dirty and recomputes whether Save and Cancel may be used. RefreshState derives
' a State snapshot from the loaded fields and makes inputs read-only for final returns or proforma
' data. Save runs the binder pre-save, a custom pre-save hook, the binder save and a custom
' post-save hook, then closes, reloads or resets the screen according to configuration flags.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security

Imports TELRAREL.Common.Helpers

Imports System.Windows.Forms


Namespace TaxReturn_Client.Editor


	Public Class BusinessLogic

		''' <summary>
		''' Holds the snapshot computed by the last RefreshState call and stays at its default until
		''' RefreshState first runs.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property : Private _currentState As State

		''' <summary>
		''' Every method reads and writes screen state through this shared configuration rather than
		''' keeping its own copies.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub


		''' <summary>
		''' Select Case True runs only the first case whose test is true. F7 and F8 call
		''' SelectNextControl with opposite direction flags from the active control. F12 and F11
		''' only highlight a button. Alt+S and Alt+C act only while the button is ReadWrite, so a
		''' disabled Save cannot be triggered from the keyboard.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)

			Try
				With _cfg
					Select Case True
						Case e.KeyCode = Keys.F7
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
						Case e.KeyCode = Keys.F8
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
						Case e.KeyCode = Keys.F12
							_cfg.Fields.MainSaveButton.Highlight()
						' Comparison binds tighter than And in VB, so this reads as Alt held and
						' the key being S.
						Case e.Alt And e.KeyCode = Keys.S
							If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
								.Fields.MainSaveButton.Select()
								' The click handler is called directly with Nothing for sender and
								' args, and it rechecks the Save permission itself before doing
								' anything.
								.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
							End If
						Case e.KeyCode = Keys.F11
							_cfg.Fields.MainCancelButton.Highlight()
						Case e.Alt And e.KeyCode = Keys.C
							If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
								.Fields.MainCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
					End Select

				End With
			Catch exData As Common.Structures.ScreenDataException
				' ScreenDataException is caught first so its parameter text and user message reach
				' the abort handler; any other exception falls through to the general catch.
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Finally runs on every path, so an abort flag already set elsewhere also raises
				' the critical-error screen here.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Each input change handler in this class follows the same steps: mark the binder dirty,
		''' then refresh Save and Cancel with interaction type Others, so one edit is enough to
		''' enable Save once the required fields are filled.
		''' </summary>
		Public Sub BirthDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub CompositeSocialSecurityNoTextBox_TextChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub FirstNameTextBox_TextChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub LastNameTextBox_TextChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MiddleNameTextBox_TextChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub OccupationTextBox_TextChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub PhoneCodeCountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub PhoneNoTextBox_TextChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SexIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Others)

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Updated to the binder's dirty flag on each permission refresh.
		''' </summary>
		Private IsDirty_Condition_LastRecordedValue As Boolean
		''' <summary>
		''' Works on the modal permission layer, which is separate from the state layer set by
		''' RefreshState. Save becomes ReadWrite only when the data is both dirty and valid; for
		''' example, dirty with no first name gives Disabled. Cancel is always ReadWrite; its
		''' caption is reset when clean and becomes "&amp;Cancel" when dirty, where the ampersand
		''' makes C the access key.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim _isDirty As Boolean = _cfg.DataBinder.IsDirty

				Dim _isValid As Boolean = True
				If Not Main_IsValid() Then
					_isValid = False
				End If

				' record for future tracking
				If _isDirty <> IsDirty_Condition_LastRecordedValue Then
					IsDirty_Condition_LastRecordedValue = _isDirty
				End If

				If _isDirty AndAlso _isValid Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				If Not _isDirty Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite

			End With

		End Sub


		''' <summary>
		''' Checks only for Nothing on the social security number, first name, last name, phone
		''' country code and phone number and returns False at the first missing one. Birth date,
		''' middle name, occupation and sex are not required.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .CompositeSocialSecurityNoTextBox.Value Is Nothing Then Return False
				If .FirstNameTextBox.Value Is Nothing Then Return False
				If .LastNameTextBox.Value Is Nothing Then Return False
				If .PhoneCodeCountryIDComboBox.SelectedValue Is Nothing Then Return False
				If .PhoneNoTextBox.Value Is Nothing Then Return False
				Return True
			End With
		End Function

		''' <summary>
		''' Add and Edit always have opposite values, decided by whether TaxReturnID has a value.
		''' Each remaining flag is true only when ExactMatch reports the expected Boolean. For
		''' example, HasProformaData True with IsPlaceholderSocialSecurityNo False sets both
		''' proforma flags, while a placeholder number sets only hasProformaData.
		''' </summary>
		Protected Function GetState() As State

			With _cfg.Fields
				Return New State(
					Add:=(Not .TaxReturnID.HasValue),
					Edit:=.TaxReturnID.HasValue,
					hasProformaAndIsNotDefaultSocialSecurityNo:=GeneralHelpers.ExactMatch(.HasProformaData, True) AndAlso GeneralHelpers.ExactMatch(.IsPlaceholderSocialSecurityNo, False),
					hasProformaData:=GeneralHelpers.ExactMatch(.HasProformaData, True),
					taxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
				)
			End With

		End Function

		Public Sub RefreshState()

			Try
				With _cfg.Fields
					' The snapshot must be taken before permissions are reset and reassigned,
					' because every rule below reads from it.
					_currentState = GetState()

					' wind back control permissions
					.MainSaveButton.ControlPermissions.ResetState()
					' Resetting first keeps a read-only state from a previous load from surviving
					' once the record no longer meets its condition.
					.BirthDateDatePicker.ControlPermissions.ResetState()
					.CompositeSocialSecurityNoTextBox.ControlPermissions.ResetState()
					.FirstNameTextBox.ControlPermissions.ResetState()
					.LastNameTextBox.ControlPermissions.ResetState()
					.MiddleNameTextBox.ControlPermissions.ResetState()
					.OccupationTextBox.ControlPermissions.ResetState()
					.PhoneCodeCountryIDComboBox.ControlPermissions.ResetState()
					.PhoneNoTextBox.ControlPermissions.ResetState()
					.SexIDComboBox.ControlPermissions.ResetState()

					' set appropriate state
					If _currentState.TaxReturnStatusID_IsFinal Then
						' A final return locks every input and Save. Proforma data additionally
						' locks the three name fields, and the social security number is locked
						' only when it is not the placeholder. Birth date, occupation, phone and
						' sex are locked only by the final status.
						.BirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasProformaAndIsNotDefaultSocialSecurityNo Then
						.CompositeSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.CompositeSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasProformaData Then
						.FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasProformaData Then
						.LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.HasProformaData Then
						.MiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.MiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.OccupationTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.PhoneCodeCountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.PhoneNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.SexIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' apply permissions
					.BirthDateDatePicker.ControlPermissions.ApplyPermissionType()
					' Nothing reaches the controls until ApplyPermissionType is called, so a
					' control added above also needs its reset and apply calls.
					.CompositeSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
					.FirstNameTextBox.ControlPermissions.ApplyPermissionType()
					.LastNameTextBox.ControlPermissions.ApplyPermissionType()
					.MiddleNameTextBox.ControlPermissions.ApplyPermissionType()
					.OccupationTextBox.ControlPermissions.ApplyPermissionType()
					.PhoneCodeCountryIDComboBox.ControlPermissions.ApplyPermissionType()
					.PhoneNoTextBox.ControlPermissions.ApplyPermissionType()
					.SexIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()

				End With

			Catch exData As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Does nothing unless Save is ReadWrite and the binder pre-save returns True. A failing or
		''' throwing custom pre-save hook stops the save before any data is written.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

			Dim isValid As Boolean = True
			Dim isReadOnly As Boolean = True

			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
					If _cfg.DataBinder.Main_PreSave() Then

						Try
							_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
							If Not _cfg.CustomMethodResult.Success Then
								' A failed hook aborts silently unless it supplies a message.
								If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
								Exit Sub
							End If
						Catch ex As Exception
							MainForm.LogCustomMethodException(ex)
							MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
							Exit Sub
						End Try

						' The binder result decides which of the close, reload and reset branches
						' below run, and it is passed on to the post-save hook.
						isValid = _cfg.DataBinder.Main_Save()

						If isValid And isReadOnly Then
							' Closing takes priority. Otherwise, unless reset is configured, the
							' screen is reinitialised with the saved TaxReturnID so that a newly
							' added record reloads as an edit.
							If _cfg.IsCloseOnSave Then
								_cfg.DialogForm.DialogResult = DialogResult.OK
							ElseIf Not _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								_cfg.SpawnParameters.TaxReturnID = .TaxReturnID
								_cfg.Refresh()
							End If
						End If

						Try
							' The post-save hook runs whether or not the save succeeded and
							' receives the result so it can react to failure.
							_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isValid)
							If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						Catch ex As Exception
							MainForm.LogCustomMethodException(ex)
							' A throwing post-save hook is logged but not shown, and the early
							' exit skips the reset below.
							Exit Sub
						End Try

						If isValid And isReadOnly Then
							' Reset-on-save refreshes only after the post-save hook has run,
							' unlike the close and reload branches, which act before it.
							If _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								_cfg.Refresh()
							End If
						End If

					End If
				End If
			End With

		End Sub

		''' <summary>
		''' Closes with DialogResult.Cancel without checking unsaved changes and without the abort
		''' handling used by the other handlers.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With

		End Sub
	End Class

End Namespace
