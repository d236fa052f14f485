' Handles the editor's user actions: keyboard shortcuts, text changes in the notes and
' override-hours fields, and the save and cancel buttons, with Controller wiring the field events
' to these handlers. Each edit marks the shared DataBinder dirty and then calls
' Main_RefreshControlPermissions, which turns the save button on or off and relabels cancel, so
' save and Alt+S only work after an edit. Saving runs DataBinder's pre-save and save steps, then
' either sets the dialog result or re-initialises and refreshes the screen through Configuration.
' Handler errors set Configuration's abort flag, and a set flag is reported through MainForm.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Constants.UserInteractionType
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Main.Screens.ProjectEfficiency.Editor
Imports Telerik.WinControls.UI
Imports TELRAREL.Common.Structures

Namespace ProjectEfficiency.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration; the fields, the data binder, the dialog form and the
        ''' save/close flags are all reached through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Add/edit snapshot, replaced by RefreshState each time the screen refreshes.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return Me._currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            Me._cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through tab stops, wrapping at the ends. F12
        ''' and F11 only highlight the save and cancel buttons. Alt+S and Alt+C run the click
        ''' handlers, but only when that button's current permission is Modal, so Alt+S does nothing
        ''' until an edit has enabled saving. The button is selected before its handler is called
        ''' with no sender or arguments, which neither handler reads.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With Me._cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And (e.KeyCode = Keys.S) Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And (e.KeyCode = Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                ' A ScreenDataException passes on its parameter text and user-facing message; any
                ' other exception is recorded with only the exception itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Checked on every exit, whether or not this call threw, so any abort flag set on
                ' the configuration leads to the critical-error screen.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With Me._cfg.Fields
                End With
                ' Any change to the notes counts as an edit, so the permission refresh that
                ' follows enables saving.
                Me._cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(DefaultTrigger)
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub OverrideEfficiencyHoursTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    ' Clearing the override hours also clears the notes, so notes are dropped
                    ' along with the override value.
                    If .OverrideEfficiencyHoursTextBox.Value Is Nothing Then
                        .NotesTextBox.Value = Nothing
                    End If
                End With
                Me._cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(DefaultTrigger)
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub OverrideEfficiencyHoursTextBox_Validated(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    ' Resets the field's previous-text record once a changed value has passed
                    ' validation; unchanged text leaves it as it is.
                    If .OverrideEfficiencyHoursTextBox.HasTextChanged Then
                        .OverrideEfficiencyHoursTextBox.ResetPrevText()
                    End If

                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Recomputes the save and cancel button settings from the binder's dirty flag. After
        ''' typing in the notes, IsDirty is True, so save gets Modal and cancel is captioned
        ''' &amp;Cancel. On a clean screen, save gets AccessDenied and cancel gets its default
        ''' caption.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            Static IsDirty_Last As Boolean
            With Me._cfg.Fields
                Dim IsIgnoreDirty As Boolean = True
                Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty
                If Not isDirty = IsDirty_Last Then
                    IsDirty_Last = isDirty
                End If
                ' IsIgnoreDirty is True here, so this condition reduces to isDirty.
                If isDirty AndAlso Not IsIgnoreDirty = False Then
                    Me._cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                Else
                    Me._cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If

                ' Cancel's caption is replaced while there are unsaved edits and restored to the
                ' button's default once the binder is clean.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is granted Modal whatever the dirty state, so it can always close the
                ' dialog.
                Me._cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                ' Save shows once an edit makes the binder dirty.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Add is true only when no ProjectEfficiencyID is held and Edit only when one is, so
        ''' exactly one flag is set; a new record with an empty ID yields State(True, False).
        ''' </summary>
        Protected Function GetState() As State
            Return New State(Not Me._cfg.Fields.ProjectEfficiencyID.HasValue, Me._cfg.Fields.ProjectEfficiencyID.HasValue)
        End Function

        ''' <summary>
        ''' Takes a fresh add/edit snapshot, then resets and reapplies the save button's
        ''' permissions; Configuration.Refresh calls this after the permission refresh and the
        ''' subtitle update.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With Me._cfg.Fields
                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Saving needs the save button's current permission to be Modal and
        ''' DataBinder.Main_PreSave to return True; if either fails, Main_Save is never called.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
            Dim IsDebug As Boolean = True
            With Me._cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal Then
                    If Me._cfg.DataBinder.Main_PreSave() Then
                        Dim isSaveSuccess As Boolean = Me._cfg.DataBinder.Main_Save()
                        ' IsDebug is always True, so these branches depend only on isSaveSuccess.
                        ' With the default flags (close on save, no reset), a successful save sets
                        ' DialogResult OK. With close-on-save off and no reset, the screen is
                        ' re-initialised and refreshed.
                        If isSaveSuccess And IsDebug Then
                            If Me._cfg.IsCloseOnSave Then
                                Me._cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                            Else
                                If Not Me._cfg.IsResetOnSave Then
                                    Me._cfg.IsInitialised = False
                                    ' Passes the ID now held by the fields into the spawn
                                    ' parameters before the refresh reloads the screen.
                                    Me._cfg.SpawnParameters.ProjectEfficiencyID = .ProjectEfficiencyID
                                    Me._cfg.Refresh()
                                End If
                            End If
                        End If
                        ' Runs independently of the block above: with IsResetOnSave on, the screen
                        ' is re-initialised and refreshed without touching the spawn ID. If
                        ' IsCloseOnSave is also on, this runs after DialogResult has been set.
                        If isSaveSuccess And IsDebug Then
                            If Me._cfg.IsResetOnSave Then
                                Me._cfg.IsInitialised = False
                                Me._cfg.Refresh()
                            End If
                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Sets DialogResult to Cancel and closes the dialog straight away, whatever the dirty
        ''' state; there is no prompt about unsaved edits.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With Me._cfg.Fields
                Me._cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me._cfg.DialogForm.Close()
            End With
        End Sub

    End Class

End Namespace
