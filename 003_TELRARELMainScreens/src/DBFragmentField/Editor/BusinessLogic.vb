' Holds the editor's event and key logic; each handler works through the shared Configuration to
' reach the fields, the data binder and the dialog. Edits to the text box, check box or combo box
' mark the binder dirty and recompute which buttons are usable. Save and cancel can be reached by
' click, by F12/F11 highlighting, or by Alt+S/Alt+C. A successful save either closes the dialog or
' reloads the screen through Configuration.Refresh. Most handlers share one error pattern: the
' exception is recorded on the configuration, and the Finally block raises a critical screen error
' whenever the abort flag is set.
Imports TELRAREL.Common.Attributes
Imports RalnoRo
Imports RalnoRo.WinForms.Constants

Namespace DBFragmentField.Editor
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set only by RefreshState; it stays at the structure's default, with both flags False, until
    ''' RefreshState first runs.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backward and forward with wrap-around. Alt+S and Alt+C act only when
    ''' the button currently has Write permission. They then select the button and call its click
    ''' handler directly, passing Nothing for sender and e, which those handlers never read.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    'main
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    'main
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Write Then
                        .Fields.MainSaveButton.Select
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    'main
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    'main
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Write Then
                        .Fields.MainCancelButton.Select
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own parameter text and user-facing message, so
            ' these are passed through; any other exception is recorded with defaults.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "KeyDown")
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "KeyDown")
        Finally
            ' Checked even when no exception was caught, so an abort flagged by a called method
            ' also ends in a critical error.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        
    End Sub

    Public Sub BusinessLogicTextTextBox_TextChanged(sender As Object, e As System.EventArgs)
        'main
        'SET DIRTY FLAG
        Try
            Dim fld = _cfg.Fields
            ' Any change counts as dirty, even a change back to the original value; the permission
            ' refresh below then uses this flag.
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "BusinessLogicTextTextBox_TextChanged")
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "BusinessLogicTextTextBox_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        
    End Sub

    Public Sub IsCompleteCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
        'main
        'SET DIRTY FLAG
        Try
            Dim fld = _cfg.Fields
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "IsCompleteCheckBox_ToggleStateChanged")
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "IsCompleteCheckBox_ToggleStateChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        
    End Sub

    Public Sub ScreenControlIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        'main
        'SET DIRTY FLAG
        Try
            Dim fld = _cfg.Fields
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "ScreenControlIDComboBox_SelectedValueChanged")
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "ScreenControlIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        
    End Sub


    ''' <summary>
    ''' Save is writable only when data is dirty and both required fields have values. For example,
    ''' a dirty screen with no SortOrder leaves Save Restricted. Cancel is always writable, and its
    ''' caption changes with the dirty state.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As System.String = Nothing)

        ' Static, so the value survives between calls on the same instance.
        Static main_PreviousIsDirtyState As Boolean

        Dim fld = _cfg.Fields
        Dim dataIsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim allIsValid As Boolean = True

        If Not Main_IsValid() Then
            allIsValid = False
        End If

        'UPDATE CONTROL PERMISSIONS
        If dataIsDirty <> main_PreviousIsDirtyState Then
            main_PreviousIsDirtyState = dataIsDirty
        End If

        If dataIsDirty And allIsValid <> False Then
            fld.MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
        Else
            fld.MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Restricted
        End If

        If Not dataIsDirty Then
            fld.MainCancelButton.ResetCaption()
        Else
            ' The ampersand marks C as the mnemonic, matching the Alt+C shortcut in KeyDown.
            fld.MainCancelButton.Caption = "&Cancel"
        End If

        fld.MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Write
        fld = Nothing

    End Sub

    ''' <summary>
    ''' FragmentFieldID and SortOrder are the required fields; the method returns False as soon as
    ''' either has no value.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        'required
        With _cfg.Fields

            If Not .FragmentFieldID.HasValue Then Return False
            If Not .SortOrder.HasValue Then Return False
            Return True

        End With

    End Function

    ''' <summary>
    ''' Exactly one flag is True: a missing FragmentFieldID means Add, and a present one means Edit.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .FragmentFieldID.HasValue, .FragmentFieldID.HasValue)
        End With

    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields

                _currentState = GetState()

                ' Runs after Main_RefreshControlPermissions in Configuration.Refresh, so the modal
                ' type set there is reapplied to the control.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()


            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "RefreshState")
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\BusinessLogic.vb", "RefreshState")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Nothing happens unless Save is writable and PreSave agrees. With the defaults (close on save
    ''' True, reset on save False), a successful save sets DialogResult OK. If close is off and
    ''' reset is off, the screen reloads with the saved ID. If reset is on, it reloads blank.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim result As Boolean = True

        Dim fld = _cfg.Fields

        If fld.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Write Then
            If _cfg.DataBinder.Main_PreSave() Then
                Dim isSaveSuccess As Boolean = _cfg.DataBinder.Main_Save()
                If isSaveSuccess And result Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            'reload screen with ID
                            _cfg.IsInitialised = False
                            ' Passes the saved record's ID in, so the reload shows that record in
                            ' edit state rather than a blank add screen.
                            _cfg.SpawnParameters.FragmentFieldID = fld.FragmentFieldID
                            _cfg.Refresh()
                        End If
                    End If
                End If
                ' Separate from the branch above, so if both the close and reset flags are True,
                ' the dialog result is set and a clean reload also runs.
                If isSaveSuccess And result AndAlso _cfg.IsResetOnSave Then
                    'reload a clean screen for data capture
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

                fld = Nothing

            End If
        End If

    End Sub

    ''' <summary>
    ''' Closes without saving or prompting, whatever the dirty state.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With

    End Sub
End Class
End Namespace
