' Runs the behaviour of a client detail screen: it reacts to edits, key presses and button clicks,
' and decides which controls are editable, read-only or hidden. All state lives behind the
' injected Configuration (fields, DataBinder, custom hooks, Refresh), apart from a cached State
' snapshot and a modal flag. Each edit handler marks the DataBinder dirty and calls
' Main_RefreshControlPermissions, which turns dirtiness into an app-wide modal lock and sets Save
' and Cancel availability. RefreshState separately rebuilds a State from the bound fields and
' applies per-control read-only or invisible rules. Handler errors go to SetAbortAndClose, and a
' set abort flag sends the screen to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout.Controls
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Project

Namespace Client.Details
	''' <summary>
	''' Holds no data of its own beyond the cached State and the modal flag, so two instances built
	''' on the same Configuration would share every field, binder and hook through it.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' Every member reads and writes screen data through this configuration, including the
		''' DataBinder dirty flag that drives the modal and Save/Cancel rules below.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Snapshot taken by the most recent RefreshState; it is not set until RefreshState first
		''' runs, so callers of CurrentState see the last computed rules rather than live field
		''' values.
		''' </summary>
		Private _currentState As State
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

#Region "Form Events"

		''' <summary>
		''' Only stores the configuration; _currentState and _screenIsModal keep their defaults
		''' until the first permission and state refresh.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' A tab switch reloads the whole screen through the configuration rather than refreshing
		''' only the newly selected tab.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub

		''' <summary>
		''' Opens the project editor as a dialog seeded with this client's ID and opens that
		''' project's detail screen only if the dialog was not cancelled and it produced a
		''' ProjectID. For example, OK with ProjectID Nothing opens nothing, and Cancel opens
		''' nothing whatever ProjectID holds.
		''' </summary>
		Public Sub ADDPROJECTBUTTON_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' The DirectCast on the next line assumes the dialog returns the editor's Fields
				' type; any other type raises an InvalidCastException that this handler does not
				' catch.
				Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Project.Editor.Configuration), New Screens.Project.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
				With DirectCast(screenResult.Fields, Screens.Project.Editor.Fields)

					If screenResult.Result <> DialogResult.Cancel Then
						If .ProjectID IsNot Nothing Then
							MainForm.OpenScreen(GetType(Project.Details.Configuration), New Screens.Project.Details.SpawnParameters With {.ProjectID = DirectCast(screenResult.Fields, Screens.Project.Editor.Fields).ProjectID}, False)
						End If
					End If

				End With
			End With
		End Sub

		''' <summary>
		''' Opens the tax return details for LastConfirmedTaxReturnID; RefreshState hides this
		''' button when that ID has no value, so in normal use the ID is set here.
		''' </summary>
		Public Sub MAIN_EDITTAXRETURNBUTTON_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				App.MainForm.OpenScreen(GetType(TaxReturn.Details.Configuration), New TaxReturn.Details.SpawnParameters With {.TaxReturnID = _cfg.Fields.LastConfirmedTaxReturnID}, False)
			End With
		End Sub

        ''' <summary>
        ''' Runs the custom pre-navigation hook first; a failed result (with its message, if any) or
        ''' a thrown exception stops here, and only a successful hook reaches
        ''' MarkAsReadyToSendToCCH, whose Boolean result is ignored.
        ''' </summary>
        Public Sub MarkAsReadyToSendToCCHButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Add custom pre navigation code here. For navigation as a result of a grid row click, use the PreNavGridRow method.
                Try
                    ' The hook result is stored on the shared configuration, so it overwrites
                    ' whatever an earlier hook call left in CustomMethodResult.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.MARKASREADYTOSENDTOCCHBUTTON_PreNav(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    ' A throwing hook is logged with this method's name and reported to the user,
                    ' but unlike the control handlers it does not abort and close the screen.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(MarkAsReadyToSendToCCHButton_Click))
                    MessageBoxHelper.ShowOK(String.Format("{0} performing the pre navigation action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                    Exit Sub
                End Try

                _cfg.BusinessLogic.MarkAsReadyToSendToCCH()
            End With
        End Sub

#End Region

#Region "Form Key Events"

        ''' <summary>
        ''' Maps shortcut keys: F7 and F8 move focus between controls, F12 and F11 only focus Save
        ''' or Cancel, and Alt+S and Alt+C actually invoke save or cancel. The last two run only
        ''' when the button is Available and the Main tab is selected.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    'F7=Move to next control
                    If e.KeyCode = Keys.F7 Then
                        'In deeply nested screens with dockable panels, grid focus cannot be returned to the selected row. In this case, we allow user to simply move to the next control. When the grids focus is lost, it will refresh to the selected row.
                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)

                        'F8=Move to previous control
                    ElseIf e.KeyCode = Keys.F8 Then
                        'In deeply nested screens with dockable panels, grid focus cannot be returned to the selected row. In this case, we allow user to simply move to the previous control.
                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)

                        'F12=Default save button click
                    ElseIf e.KeyCode = Keys.F12 Then
                        ' F12 only moves focus to the save button; unlike Alt+S it does not run
                        ' the save.
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainSaveButton.Select()
                        End If

                        'Alt+S=Save
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Checks the same permission the button itself shows, so the keyboard
                        ' cannot save while Save is unavailable (for example a clean or invalid
                        ' record); MainSaveButton_Click repeats the check anyway.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            If .Fields.Tabs.SelectedTab = "Main" Then
                                .Fields.MainSaveButton.Select()
                                ' Passing Nothing for sender and e means the pre- and post-save
                                ' custom hooks receive Nothing for both when the save is started
                                ' from the keyboard.
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End If

                        'F11=Default cancel button click
                    ElseIf e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            ' As with F12, F11 only focuses the cancel button and leaves the
                            ' record unchanged.
                            _cfg.Fields.MainCancelButton.Select()
                        End If

                        'Alt+C=Cancel
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            If .Fields.Tabs.SelectedTab = "Main" Then
                                .Fields.MainCancelButton.Select()
                                ' CancelButton_Click ignores its arguments, so the Nothing values
                                ' have no effect there.
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If

                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException supplies its own parameter text and user error message to
                ' the abort; any other exception passes Nothing for those details.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(KeyDown))

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(KeyDown))

            Finally
                ' The finally block tests the configuration's abort flag, so it also triggers
                ' ScreenCriticalError when no exception occurred here but the flag was already set
                ' by an earlier call.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

#End Region

#Region "Control Events"

		''' <summary>
		''' Each simple edit handler follows this pattern: mark dirty, then recompute modal and
		''' Save/Cancel permissions with ControlChange_User. None of them call RefreshState, so
		''' state rules such as read-only fields are not re-evaluated on these edits.
		''' </summary>
		Public Sub AdminUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					' IsDirty must be set before this call because Main_RefreshControlPermissions
					' reads it to decide whether to lock other windows and enable Save.
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(AdminUIDComboBox_SelectedValueChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(AdminUIDComboBox_SelectedValueChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub AffiliationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					' Same pattern as the other value-change handlers: a change marks the record
					' dirty and refreshes the modal and Save/Cancel permissions.
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(AffiliationIDComboBox_SelectedValueChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(AffiliationIDComboBox_SelectedValueChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub ClientRefTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(ClientRefTextBox_TextChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(ClientRefTextBox_TextChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub CompositeEmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(CompositeEmailAddressTextBox_TextChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(CompositeEmailAddressTextBox_TextChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub CompositeSocialSecurityNoTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					' Editing this number marks the record dirty like any other field;
					' Main_IsValid does not check it, so it never blocks Save.
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(CompositeSocialSecurityNoTextBox_TextChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(CompositeSocialSecurityNoTextBox_TextChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub CurrentCountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(CurrentCountryIDComboBox_SelectedValueChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(CurrentCountryIDComboBox_SelectedValueChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub FirstNameTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					' First name is one of the fields Main_IsValid requires, so clearing it to
					' Nothing makes Save unavailable on this recompute.
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(FirstNameTextBox_TextChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(FirstNameTextBox_TextChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub HasTaxReturnReminderCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					' Only marks dirty here; whether this box is editable at all is decided by
					' RefreshState through HasNoUser and IsReadyToSendToCCH.
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(HasTaxReturnReminderCheckBox_ToggleStateChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(HasTaxReturnReminderCheckBox_ToggleStateChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub HasTwoFactorCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(HasTwoFactorCheckBox_ToggleStateChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(HasTwoFactorCheckBox_ToggleStateChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Keeps the user-related boxes consistent: unchecking HasUser clears both the tax return
		''' reminder and two-factor boxes, and checking it turns two-factor on. For example,
		''' checking HasUser with two-factor off leaves two-factor on and the reminder unchanged.
		''' </summary>
		Public Sub HasUserCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					' The comparison is wrapped as Not (IsChecked = True), so the box counts as
					' unchecked whenever it is not exactly True.
					If Not .HasUserCheckBox.IsChecked = True Then .HasTaxReturnReminderCheckBox.IsChecked = False

					If Not .HasUserCheckBox.IsChecked = True Then .HasTwoFactorCheckBox.IsChecked = False

					If .HasUserCheckBox.IsChecked = True Then .HasTwoFactorCheckBox.IsChecked = True

					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
					' Unlike plain field edits this one calls RefreshState, because the HasUser
					' value feeds HasNoUser, which makes the reminder and two-factor boxes
					' read-only. Unchecking HasUser therefore both clears those boxes and locks
					' them.
					RefreshState()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(HasUserCheckBox_ToggleStateChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(HasUserCheckBox_ToggleStateChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Unchecking IsActive also clears HasUser; RefreshState then makes HasUser read-only
		''' through IsNotActive, so an inactive client cannot be given a user until reactivated.
		''' </summary>
		Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					If Not .IsActiveCheckBox.IsChecked = True Then .HasUserCheckBox.IsChecked = False

					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
					' RefreshState is needed so the new IsActive and HasUser values reach the
					' State flags that lock HasUser and the user-related boxes.
					RefreshState()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(IsActiveCheckBox_ToggleStateChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(IsActiveCheckBox_ToggleStateChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub LastNameTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					' Last name is required by Main_IsValid, so clearing it disables Save on this
					' recompute.
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(LastNameTextBox_TextChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(LastNameTextBox_TextChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub MiddleNameTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(MiddleNameTextBox_TextChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(MiddleNameTextBox_TextChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub OfficeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					' The office selection is required by Main_IsValid; an empty selection makes
					' Save unavailable on this recompute.
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(OfficeIDComboBox_SelectedValueChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(OfficeIDComboBox_SelectedValueChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub PhoneCodeCountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(PhoneCodeCountryIDComboBox_SelectedValueChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(PhoneCodeCountryIDComboBox_SelectedValueChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub PhoneNoTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(PhoneNoTextBox_TextChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(PhoneNoTextBox_TextChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub SalesPersonUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(SalesPersonUIDComboBox_SelectedValueChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(SalesPersonUIDComboBox_SelectedValueChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		Public Sub TaxContactUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'Your custom code here
					_cfg.DataBinder.IsDirty = True
					' Same pattern as the other value-change handlers; this is the last of the
					' simple dirty-marking handlers.
					Main_RefreshControlPermissions(UserInteractionType.ControlChange_User)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(TaxContactUIDComboBox_SelectedValueChanged))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(TaxContactUIDComboBox_SelectedValueChanged))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

#End Region

#Region "Control Permissions"

		''' <summary>
		''' Remembers the last modal state pushed to the main form, so the app-wide broadcast runs
		''' only when dirtiness flips. It starts False, so a first call on a clean screen skips the
		''' broadcast entirely.
		''' </summary>
		Private _screenIsModal As Boolean
		''' <summary>
		''' Turns the DataBinder dirty flag and field validity into permissions. The optional
		''' interaction type and grid name are accepted from callers but do not change the outcome
		''' here.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = UserInteractionType.None, Optional gridName As String = Nothing)
			With _cfg.Fields
				Dim dataRowIsDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim dataRowIsValid As Boolean = True

				' Validity only affects the Save button; it plays no part in the modal lock.
				If Not Main_IsValid() Then dataRowIsValid = False

				'Modal Permission Type
				If dataRowIsDirty <> _screenIsModal Then
					'Set screen IsModal differently from default configuration
					'Unless screen is setup otherwise (i.e. IsModal can be based on parent screens),
					'IsModal is always False when not dirty and True when dirty
					_screenIsModal = dataRowIsDirty
					' Sets the whole application's modal flag so the main form can treat this
					' screen as holding unsaved edits.
					App.MainForm.IsModal = dataRowIsDirty

					Dim permissionTypeOtherScreens As PermissionType
					Dim permissionTypeCurrentScreen As PermissionType
					' Dirty: other windows, menus and tabs become ModalButClickable and this
					' screen's action buttons ModalUnavailable. Clean: everything goes back to
					' Available.
					If dataRowIsDirty Then
						'When screen is modal (Dirty), act as a modal control set
						permissionTypeOtherScreens = PermissionType.ModalButClickable
						permissionTypeCurrentScreen = PermissionType.ModalUnavailable
					Else
						'When screen is not modal (Clean), act as an normal control set
						permissionTypeOtherScreens = PermissionType.Available
						permissionTypeCurrentScreen = PermissionType.Available
					End If

					'Set modal permission type on all windows different from this configuration
					App.MainForm.SetNonActiveWindows(permissionTypeOtherScreens)

					'Set modal permission type on nav menu
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionTypeOtherScreens
					' Both navigation menus get the same modal type as the other windows, so
					' navigation is treated the same way as switching windows.
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionTypeOtherScreens

					'Set modal permission type on all tabs different from this configuration
					SetScreenTabModalPermissionType("Main", permissionTypeOtherScreens)

					'Set modal permission type on this screen's controls
					.DeleteButton.ControlPermissions.ModalPermissionType = permissionTypeCurrentScreen
					' While dirty, Delete, mark-for-export, add project and edit tax return are
					' all blocked, leaving only Save and Cancel to be decided below.
					.MarkAsReadyToSendToCCHButton.ControlPermissions.ModalPermissionType = permissionTypeCurrentScreen
					.AddProjectButton.ControlPermissions.ModalPermissionType = permissionTypeCurrentScreen
					.Main_EditTaxReturnButton.ControlPermissions.ModalPermissionType = permissionTypeCurrentScreen

				Else
					'Do not set modal permission type on non active windows for performance

				End If

				' Save needs both unsaved edits and valid data. For example, dirty with LastName
				' Nothing gives ModalUnavailable, and clean with all fields valid also gives
				' ModalUnavailable.
				If dataRowIsDirty AndAlso dataRowIsValid Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Available
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ModalUnavailable
				End If

				' Cancel stays available on a new record (no ClientID) even when nothing has
				' changed, so an unsaved new screen can always be closed with Cancel.
				If dataRowIsDirty OrElse (Not .ClientID.HasValue) Then
					.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Available
				Else
					.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ModalUnavailable
				End If

			End With
		End Sub

		''' <summary>
		''' Applies the permission to every tab except the one named, matched by string literal;
		''' adding a tab means adding another line here. Called with "Main", only the export-error
		''' tab changes.
		''' </summary>
		Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
			With _cfg.Fields
				If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
				If excludeScreenTab <> "CCHExportError" Then .CCHExportErrorTab.ControlPermissions.ModalPermissionType = permissionType
			End With
		End Sub

		''' <summary>
		''' A record is valid only when first name, last name and office are all set; the text
		''' checks test for Nothing only and nothing else.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .FirstNameTextBox.Value Is Nothing Then Return False

				If .LastNameTextBox.Value Is Nothing Then Return False

				If Not .OfficeIDComboBox.SelectedValue.HasValue Then Return False

			End With

			Return True
		End Function

		''' <summary>
		''' Builds the State from ten positional arguments whose order must match the State
		''' constructor; a swap would silently attach a rule to the wrong flag. The first argument
		''' (no ClientID) is read back as Add, and the checkbox arguments are read as HasNoUser and
		''' IsNotActive.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Not .ClientID.HasValue, GeneralHelpers.ExactMatch(.ClientExportStatusID_IsDuplicateSSN, True), GeneralHelpers.ExactMatch(.ClientExportStatusID_IsNotVerified, True), .ClientID.HasValue, Not .LastConfirmedTaxReturnID.HasValue, GeneralHelpers.ExactMatch(.HasUserCheckBox.IsChecked, False), GeneralHelpers.ExactMatch(.IsActiveCheckBox.IsChecked, False), GeneralHelpers.ExactMatch(.IsNotCCHFailure, True), GeneralHelpers.ExactMatch(.IsReadyToSendToCCH, True), GeneralHelpers.ExactMatch(.IsSentToCCH, True))
			End With
		End Function

		''' <summary>
		''' Rebuilds visibility and editability in three phases: snapshot the State, reset every
		''' control's state permission, then tighten with rules and apply. Because all resets come
		''' first, a rule can only make a control more restricted, and several rules on one control
		''' act as an OR.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields

					' The snapshot is taken once, so every rule below judges the same field values
					' even if a later step triggers events.
					_currentState = GetState()

					'Reset all controls to appear as available, then make next decision for UX
					.MainTab.ControlPermissions.ResetState()
					.CCHExportErrorTab.ControlPermissions.ResetState()

					' These tab-dependent resets cover the selected tab's own content and the Save
					' button, which only the Main tab carries.
					If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .CCHExportErrorTab.Name Then .CCHExportErrorTab.ControlPermissions.ResetState()

					.AdminUIDComboBox.ControlPermissions.ResetState()
					.AffiliationIDComboBox.ControlPermissions.ResetState()
					.ClientRefTextBox.ControlPermissions.ResetState()
					.CompositeEmailAddressTextBox.ControlPermissions.ResetState()
					.CompositeSocialSecurityNoTextBox.ControlPermissions.ResetState()
					.CurrentCountryIDComboBox.ControlPermissions.ResetState()
					.FirstNameTextBox.ControlPermissions.ResetState()
					.HasTaxReturnReminderCheckBox.ControlPermissions.ResetState()
					.HasTwoFactorCheckBox.ControlPermissions.ResetState()
					.HasUserCheckBox.ControlPermissions.ResetState()
					.IsActiveCheckBox.ControlPermissions.ResetState()
					.LastNameTextBox.ControlPermissions.ResetState()
					.MiddleNameTextBox.ControlPermissions.ResetState()
					.OfficeIDComboBox.ControlPermissions.ResetState()
					.PhoneCodeCountryIDComboBox.ControlPermissions.ResetState()
					.PhoneNoTextBox.ControlPermissions.ResetState()
					.SalesPersonUIDComboBox.ControlPermissions.ResetState()
					.TaxContactUIDComboBox.ControlPermissions.ResetState()
					.DeleteButton.ControlPermissions.ResetState()
					.MarkAsReadyToSendToCCHButton.ControlPermissions.ResetState()
					.AddProjectButton.ControlPermissions.ResetState()
					.Main_EditTaxReturnButton.ControlPermissions.ResetState()
					' Once marked ready for export, every editable field on the Main tab becomes
					' read-only.
					If (_currentState.IsReadyToSendToCCH) Then .AdminUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .AffiliationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .ClientRefTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					' The client reference and social security fields are locked by either flag,
					' so they stay read-only after sending even if the ready flag is no longer
					' set.
					If (_currentState.IsSentToCCH) Then .ClientRefTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .CompositeEmailAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .CompositeSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsSentToCCH) Then .CompositeSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .CurrentCountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					' Without a user, the reminder and two-factor boxes cannot be edited; this
					' matches HasUserCheckBox_ToggleStateChanged clearing them.
					If (_currentState.HasNoUser) Then .HasTaxReturnReminderCheckBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .HasTaxReturnReminderCheckBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.HasNoUser) Then .HasTwoFactorCheckBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .HasTwoFactorCheckBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					' An inactive client cannot have HasUser toggled, which matches
					' IsActiveCheckBox_ToggleStateChanged clearing it.
					If (_currentState.IsNotActive) Then .HasUserCheckBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .HasUserCheckBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .IsActiveCheckBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .MiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .OfficeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .PhoneCodeCountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .PhoneNoTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .SalesPersonUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					If (_currentState.IsReadyToSendToCCH) Then .TaxContactUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]

					' A new record hides the export-error tab; if that tab was selected, the
					' default tab is chosen so the user is not left on a hidden tab.
					If (_currentState.Add) Then
						.CCHExportErrorTab.ControlPermissions.StatePermissionType = PermissionType.Invisible

						If .Tabs.SelectedTab = .CCHExportErrorTab.Name Then .Tabs.SelectDefaultTab(False)
					End If

					' The export-error tab is likewise hidden when there is no export failure to
					' show, with the same fallback to the default tab.
					If (_currentState.IsNotCCHFailure) Then
						.CCHExportErrorTab.ControlPermissions.StatePermissionType = PermissionType.Invisible

						If .Tabs.SelectedTab = .CCHExportErrorTab.Name Then .Tabs.SelectDefaultTab(False)
					End If

					' A record that is ready for export makes the whole Main tab read-only and,
					' when Main is selected, the Save button too.
					If (_currentState.IsReadyToSendToCCH) Then
						.MainTab.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]

						If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
					End If

					' Delete is hidden for a new record and for one already marked ready for
					' export.
					If (_currentState.Add) Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If (_currentState.IsReadyToSendToCCH) Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					' The mark button is hidden when any of four flags is set: new record,
					' duplicate SSN, not verified, or already ready. For example, a saved,
					' verified client with no duplicate SSN that is not yet ready keeps it
					' visible.
					If (_currentState.Add) Then .MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If (_currentState.ClientExportStatusID_IsDuplicateSSN) Then .MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If (_currentState.ClientExportStatusID_IsNotVerified) Then .MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If (_currentState.IsReadyToSendToCCH) Then .MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If (_currentState.Add) Then .AddProjectButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					' Edit tax return is hidden when there is no last confirmed tax return, which
					' keeps MAIN_EDITTAXRETURNBUTTON_Click from opening a screen with no ID.
					If (_currentState.HasNoLastConfirmedTaxReturnID) Then .Main_EditTaxReturnButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					' Applying only after every rule has run means each control shows the final
					' combination of its state and modal permission types rather than an
					' intermediate one.
					.AdminUIDComboBox.ControlPermissions.ApplyPermissionType()
					.AffiliationIDComboBox.ControlPermissions.ApplyPermissionType()
					.ClientRefTextBox.ControlPermissions.ApplyPermissionType()
					.CompositeEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
					.CompositeSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
					.CurrentCountryIDComboBox.ControlPermissions.ApplyPermissionType()
					.FirstNameTextBox.ControlPermissions.ApplyPermissionType()
					.HasTaxReturnReminderCheckBox.ControlPermissions.ApplyPermissionType()
					.HasTwoFactorCheckBox.ControlPermissions.ApplyPermissionType()
					.HasUserCheckBox.ControlPermissions.ApplyPermissionType()
					.IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
					.LastNameTextBox.ControlPermissions.ApplyPermissionType()
					.MiddleNameTextBox.ControlPermissions.ApplyPermissionType()
					.OfficeIDComboBox.ControlPermissions.ApplyPermissionType()
					.PhoneCodeCountryIDComboBox.ControlPermissions.ApplyPermissionType()
					.PhoneNoTextBox.ControlPermissions.ApplyPermissionType()
					.SalesPersonUIDComboBox.ControlPermissions.ApplyPermissionType()
					.TaxContactUIDComboBox.ControlPermissions.ApplyPermissionType()
					.DeleteButton.ControlPermissions.ApplyPermissionType()
					.MarkAsReadyToSendToCCHButton.ControlPermissions.ApplyPermissionType()
					.AddProjectButton.ControlPermissions.ApplyPermissionType()
					.Main_EditTaxReturnButton.ControlPermissions.ApplyPermissionType()

					' The tabs are applied after their controls, and then again for the selected
					' tab, so the visible tab reflects the final values.
					.MainTab.ControlPermissions.ApplyPermissionType()
					.CCHExportErrorTab.ControlPermissions.ApplyPermissionType()

					If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType() 'Ensure visible control permissions are applied (i.e. Data, ReadOnly Data etc.)
					If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType() 'Ensure visible control permissions are applied (i.e. Deletable, Savable etc.)
					If .Tabs.SelectedTab = .CCHExportErrorTab.Name Then .CCHExportErrorTab.ControlPermissions.ApplyPermissionType() 'Ensure visible control permissions are applied (i.e. Data, ReadOnly Data etc.)

				End With

			Catch ex As ScreenDataException
				' A failed state refresh aborts and closes the screen through the same path the
				' event handlers use.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(RefreshState))

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(RefreshState))

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Saves only when the button is Available and the DataBinder pre-save step passes. A
		''' custom pre-save hook can veto the save. The post-save hook always runs after Main_Save,
		''' and the screen reloads only when the save succeeded.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim dataSaveResult As Boolean = True
			Dim refreshAfterPostSave As Boolean = True

			' Repeats the permission check so the keyboard path through KeyDown cannot bypass a
			' disabled Save.
			If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
				If _cfg.DataBinder.Main_PreSave Then
					'Add custom pre save code here
					Try
						' Passes sender and e straight through, which are Nothing when the save
						' starts from Alt+S.
						_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
						If Not _cfg.CustomMethodResult.Success Then 'The pre action is not valid
							If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
							Exit Sub
						End If
					Catch ex As Exception
						' A throwing pre-save hook is logged and reported, and no save happens.
						MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(MainSaveButton_Click))
						MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
						Exit Sub
					End Try

					' The save result is handed to the post-save hook, so the hook also runs and
					' can react when the save failed.
					dataSaveResult = _cfg.DataBinder.Main_Save
					'Add custom post save code here
					Try
						_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, dataSaveResult)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					Catch ex As Exception
						' A throwing post-save hook is only logged; the user sees no message and
						' the screen is not refreshed, even after a successful save.
						MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(MainSaveButton_Click))
						Exit Sub
					End Try

					' refreshAfterPostSave is always True here, so the reload depends only on the
					' save result; a failed save keeps the edits and the dirty flag for
					' correction.
					If dataSaveResult And refreshAfterPostSave Then _cfg.Refresh()
				End If
			End If
		End Sub

		''' <summary>
		''' For a record that was never saved, clears dirty and recomputes permissions before
		''' closing, which releases the app-wide modal lock set while editing. For an existing
		''' record, a refresh reloads the saved data and discards the edits.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			If _cfg.Fields.ClientID Is Nothing Then
				'DataRow was never saved, set IsDirty to False and Close screen
				_cfg.DataBinder.IsDirty = False
				Main_RefreshControlPermissions(UserInteractionType.CancelButton_Click)
				MainForm.CloseScreen(_cfg)
			Else
				'Refresh, DataBinder will set IsDirty to False
				_cfg.Refresh()
			End If
		End Sub

		''' <summary>
		''' Asks for confirmation; anything other than Yes stops here. The screen closes only if the
		''' DataBinder delete reports success, otherwise it stays open.
		''' </summary>
		Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				'Add custom pre delete code here
				Dim userResponse As DialogResult
				userResponse = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
				If userResponse <> Windows.Forms.DialogResult.Yes Then Exit Sub

				If _cfg.DataBinder.Delete Then
					'Add custom post delete code here
					MainForm.CloseScreen(_cfg)
				End If
			End With
		End Sub

#End Region

#Region "Control Traffic Light"

		''' <summary>
		''' Resets the status box to a default foreground and a fixed fallback background, then
		''' overrides both from TrafficLightID when it is set. The reset keeps a cleared ID from
		''' keeping the previous colours.
		''' </summary>
		Friend Sub ApplyTrafficLight()
			With _cfg.Fields
				.ClientExportStatusNameTextBox.ForeColor = Nothing
				.ClientExportStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

				If .TrafficLightID IsNot Nothing Then
					' CInt converts the stored ID to the integer index the helper expects for both
					' colours.
					.ClientExportStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(CInt(.TrafficLightID))
					.ClientExportStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(CInt(.TrafficLightID))
				End If

				' Permissions are reapplied after the colour change so the read-only appearance
				' uses the new ReadOnlyBackColor.
				.ClientExportStatusNameTextBox.ControlPermissions.ApplyPermissionType()

			End With
		End Sub

#End Region

		''' <summary>
		''' Confirms with the user, runs the data-layer procedure for this client and the current
		''' user, reloads the screen, and reports the outcome. Returns False on cancel or failure
		''' and True after a successful queueing.
		''' </summary>
		Friend Function MarkAsReadyToSendToCCH() As Boolean
			With _cfg.Fields

				Dim userResponse As DialogResult
				Dim action As String = "Are you sure you want to export these Client details to CCH?"

				' The prompt text is a non-empty literal, so the confirmation is always shown.
				If Not String.IsNullOrEmpty(action) Then
					userResponse = MessageBoxHelper.ShowYesNo(action, False)

					' Only an explicit No cancels; any other dialog result carries on to the
					' procedure.
					If userResponse = Windows.Forms.DialogResult.No Then
						'User has decided cancel
						Return False
					End If
				End If

				Dim screenProcResult As ProcResult

				Dim refreshAfterResponseWhenValid As Boolean = True

				' ClientID is passed as is; the button is hidden for new records, so in normal use
				' it has a value here.
				screenProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.Execute(.ClientID, WFSV.CurrentUser.UserID)
				If Not screenProcResult.Success Then
					refreshAfterResponseWhenValid = False
					' Validation failures are only shown to the user; other failures are also
					' logged with this method's name.
					If screenProcResult.IsNotValidation Then
						MainForm.LogScreenProcResultError(screenProcResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", NameOf(MarkAsReadyToSendToCCH))
					End If
					'Something is wrong, exit
					MessageBoxHelper.ShowOK(screenProcResult.UserErrorMessage(Nothing, Nothing), False)
					' The screen is reloaded even on failure, so it reflects whatever status the
					' procedure left behind.
					_cfg.Refresh()
					Return False
				Else
					' Reloading before the confirmation message lets the new ready status take
					' effect first, locking the fields and hiding the mark button through
					' RefreshState.
					_cfg.Refresh()
					If refreshAfterResponseWhenValid Then MessageBoxHelper.ShowOK("The Client Export has been queued for execution. You will receive an email notification on completion.", False)
				End If

				' Only the failure branch sets this flag False, and that branch has already
				' returned, so this line always returns True.
				Return refreshAfterResponseWhenValid

			End With
		End Function

	End Class

End Namespace
