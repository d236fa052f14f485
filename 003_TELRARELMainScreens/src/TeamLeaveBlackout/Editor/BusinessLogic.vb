' Runs the team leave blackout editor once it is open. It handles key presses, date changes and
' the save, cancel and delete buttons, and it decides which buttons are usable. Every handler
' works through the shared Configuration, which owns the Fields, DataBinder, CustomMethods and
' dialog form. A date change marks the DataBinder dirty and then recomputes permissions through
' Main_RefreshControlPermissions, which relies on Main_IsValid. Saving runs the custom pre-save
' check before DataBinder.Main_Save, then either closes the dialog or resets and refreshes the
' screen through Configuration.
Imports RalnoRo.WinForms.Controls
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports System.Windows.Forms
Imports TELRAREL.Common.Services

Namespace TeamLeaveBlackout.Editor
    ''' <summary>
    ''' Apart from the last computed State, this class holds no screen data of its own; everything
    ''' else is reached through _cfg.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' This is the screen configuration passed in by Configuration.Initialise, and it is never
        ''' reassigned.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only RefreshState sets this, so until RefreshState first runs it holds the default
        ''' State, with Add and Edit both False.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 moves focus back and F8 moves it forward through tab stops, while F12 and F11 only
        ''' highlight the save and cancel buttons. The Alt shortcuts select a button and call its
        ''' handler directly, but only when that button's current permission is Edit. This stops a
        ''' shortcut from acting while Main_RefreshControlPermissions has denied the button.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    If (e.KeyCode = Keys.F7) Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf (e.KeyCode = Keys.F8) Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf (e.KeyCode = Keys.F12) Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainSaveButton.Select()
                            ' Both arguments are Nothing here, and MainSaveButton_Click passes
                            ' them straight on to CustomMethods.Main_PreSave, so that method must
                            ' not rely on them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf (e.KeyCode = Keys.F11) Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries extra text for the user, so its fields are passed
                ' on; any other exception is reported with only the exception itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs on success as well and raises the critical error only if an abort has
                ' been flagged.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Either date change makes the record dirty, and once both dates have values that enables
        ''' Save; ToDateDatePicker_ValueChanged below does the same for the end date.
        ''' </summary>
        Public Sub FromDateDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    'Update Permissions
                    Main_RefreshControlPermissions(UserInteractionType.FieldValueChanged)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ToDateDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    'Update Permissions
                    Main_RefreshControlPermissions(UserInteractionType.FieldValueChanged)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Button permissions come from the DataBinder's dirty flag and from Main_IsValid; the
        ''' interaction type and grid name do not change the result. For example, a new record with
        ''' only a from date is dirty but not valid. Save is then denied, Cancel reads &amp;Cancel,
        ''' and Delete is denied because TeamLeaveBlackoutID has no value.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            ' Static means this keeps its value between calls on the same instance, holding the
            ' dirty flag seen last time.
            Static mainDataChanged As Boolean
            Dim isDirty As Boolean
            Dim isValid As Boolean = True

            With _cfg.Fields

                isDirty = _cfg.DataBinder.IsDirty

                If (Not Main_IsValid()) Then
                    isValid = False
                End If

                If (isDirty <> mainDataChanged) Then
                    mainDataChanged = isDirty
                End If

                ' Save is usable only when there are unsaved changes and both dates are set.
                If isDirty AndAlso (isValid <> False) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If


                ' A clean screen restores the cancel button's default caption, while a dirty one
                ' shows &Cancel. The ampersand makes C the access key, matching the Alt+C shortcut
                ' in KeyDown.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is left usable in every state, so the dialog can always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

                ' Delete needs a stored record id, and a record still being added has none.
                If .TeamLeaveBlackoutID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If

            End With

        End Sub

        ''' <summary>
        ''' A record counts as valid when both date pickers hold a value; this check looks at no
        ''' other field.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                If (Not .FromDateDatePicker.Value.HasValue) Then
                    Return False
                ElseIf (Not .ToDateDatePicker.Value.HasValue) Then
                    Return False
                End If

            End With

            Return True
        End Function

        ''' <summary>
        ''' Add and Edit are always opposites, decided only by whether the record has an id.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Add:=(Not .TeamLeaveBlackoutID.HasValue), Edit:=(.TeamLeaveBlackoutID.HasValue))
            End With
        End Function

        ''' <summary>
        ''' Configuration.Refresh calls this right after Main_RefreshControlPermissions, so the save
        ''' and delete permissions applied here reflect the latest dirty and validity check.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Saving passes three gates: the save button must have Edit permission,
        ''' DataBinder.Main_PreSave must pass, and the custom pre-save check must succeed before
        ''' DataBinder.Main_Save runs. With the default flags a successful save closes the dialog
        ''' with OK. Otherwise the screen is marked uninitialised and refreshed, so its controls
        ''' reload.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim isSaved As Boolean
            Dim isSuccess As Boolean = True

            With _cfg.Fields
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit) Then
                    If (_cfg.DataBinder.Main_PreSave) Then
                        Try
                            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                            ' A failed or cancelled pre-save stops the save, and a message appears
                            ' only when the result carries one.
                            If Not _cfg.CustomMethodResult.Success Then
                                If (_cfg.CustomMethodResult.HasMessage) Then
                                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                                End If
                                Return
                            End If
                        Catch ex As Exception
                            Main.MainForm.LogCustomMethodException(ex)
                            MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                            Return
                        End Try
                        isSaved = _cfg.DataBinder.Main_Save
                        If (isSaved And isSuccess) Then
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            ElseIf Not _cfg.IsResetOnSave Then
                                ' Clearing IsInitialised makes Configuration.Refresh reload the
                                ' controls even when nothing is dirty.
                                _cfg.IsInitialised = False
                                ' The saved record's id is copied into the spawn parameters so
                                ' that the reload targets the record just saved.
                                _cfg.SpawnParameters.TeamLeaveBlackoutID = .TeamLeaveBlackoutID
                                _cfg.Refresh()
                            End If
                        End If
                        ' With IsResetOnSave the id is not copied, so the refresh starts from the
                        ' spawn parameters as they stand.
                        If (isSaved And isSuccess) AndAlso _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With

        End Sub

        ''' <summary>
        ''' The Cancel result is set before closing so the caller sees it; the dialog closes without
        ''' a prompt even if there are unsaved changes.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

        ''' <summary>
        ''' Deleting needs an explicit Yes. The dialog then closes with OK only when
        ''' DataBinder.Delete reports success; otherwise it stays open.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                Dim dr As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)

                If (dr = DialogResult.Yes) Then
                    'User has confirmed that they are sure.........so delete it.

                    If (_cfg.DataBinder.Delete()) Then

                        'close the screen
                        _cfg.DialogForm.DialogResult = DialogResult.OK

                    End If

                End If
            End With
        End Sub

    End Class
End Namespace
