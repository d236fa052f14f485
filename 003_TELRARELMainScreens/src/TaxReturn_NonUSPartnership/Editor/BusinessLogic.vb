' Handles key presses and control changes on the non-US partnership editor, turning them into
' save, cancel, focus moves and enable/disable decisions for the notes box, the yes/no combo and
' the save button. All work goes through the shared Configuration, which holds the fields, the
' data binder and the dialog form. An edit sets the binder's dirty flag and calls
' Main_RefreshControlPermissions, which sets modal permissions for the save and cancel buttons
' from that flag. RefreshState builds a State snapshot from the current field values, then sets
' state permissions and applies them. The key handler, the control handlers and RefreshState turn
' exceptions into the configuration's abort flag and report a critical screen error from their
' Finally block.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums

Namespace TaxReturn_NonUSPartnership.Editor
Public Class BusinessLogic
#Region " Private Variables "

    ''' <summary>
    ''' Shared screen configuration passed to the constructor; every method here reaches fields,
    ''' binder, dialog form and abort state through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot written only by RefreshState; it holds its default until RefreshState first runs.
    ''' </summary>
    Private _currentState As State

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns the snapshot from the most recent RefreshState call; reading it does not recompute
    ''' anything.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

        Get
            Return _currentState
        End Get

    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub

#End Region

#Region " Key Events "

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab stops, F12 and F11 highlight the save
    ''' and cancel buttons, and Alt+S or Alt+C run the matching click handler. Each handled key
    ''' returns at once, and other keys pass through untouched.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try

            With _cfg

                If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Return
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Return
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Return
                ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then

                    ' The shortcut acts only while the save button is enabled, matching what a
                    ' mouse click could do; the click handler is called with Nothing for sender
                    ' and event args.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                    Return
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Return
                ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then

                    ' Alt+C likewise runs the cancel handler only while the cancel button is
                    ' enabled.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                    Return
                End If

            End With

        Catch ex As ScreenDataException

            ' A ScreenDataException carries its own parameter text and user message, which are
            ' passed on; any other exception uses the plain overload below.
            _cfg.SetAbortAndClose(ex,
                                  ex.Message,
                                  ex.ParameterText,
                                  ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' Finally runs on success and on failure, so the abort flag is checked whichever path
            ' was taken.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

#End Region

#Region " Control Events "

    ''' <summary>
    ''' Any typing in the notes box marks the binder dirty and recomputes the button permissions, so
    ''' after the first change save becomes enabled and cancel shows "&amp;Cancel".
    ''' </summary>
    Public Sub NonUSPartnershipNotesTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex,
                                  ex.Message,
                                  ex.ParameterText,
                                  ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' When the answer changes, the notes are cleared whether or not a value is now selected, the
    ''' binder is marked dirty, the button permissions are recomputed, and RefreshState re-evaluates
    ''' the notes box; e.g. picking an answer whose IsYes is False disables the notes.
    ''' </summary>
    Public Sub NonUSPartnershipYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

        Try

            With _cfg.Fields

                If Not .NonUSPartnershipYNAnswerIDComboBox.SelectedValue.HasValue Then

                    .NonUSPartnershipNotesTextBox.Value = Nothing
                End If

                If .NonUSPartnershipYNAnswerIDComboBox.SelectedValue.HasValue Then

                    .NonUSPartnershipNotesTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.Undefined)

                ' RefreshState runs last so GetState reads the new selection.
                RefreshState()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex,
                                  ex.Message,
                                  ex.ParameterText,
                                  ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

#End Region

#Region "Tab Specific Methods"

    ''' <summary>
    ''' Save is Enabled when the binder is dirty and ReadOnly when it is clean; cancel is set to
    ''' Enabled in both cases. Only ModalPermissionType is set here, and nothing is applied to the
    ''' controls; RefreshState's ApplyPermissionType pushes it to the save button.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            Static previousIsDirty As Boolean

            If isDirty <> previousIsDirty Then

                previousIsDirty = isDirty
            End If

            If isDirty AndAlso isValid <> False Then

                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else

                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If

            If Not isDirty Then

                ' With nothing pending, the cancel button gets its default caption back; the
                ' ampersand in "&Cancel" gives Alt+C as its access key, which KeyDown also
                ' handles.
                .MainCancelButton.ResetCaption()
            Else

                .MainCancelButton.Caption = "&Cancel"
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With

    End Sub

#End Region

#Region "State"

    ''' <summary>
    ''' Add and edit come from whether TaxReturnID has a value, so exactly one of them is True. Each
    ''' of the other three flags is set only when ExactMatch against True succeeds.
    ''' </summary>
    Protected Function GetState() As State

        Dim fields As Fields = _cfg.Fields

        Dim add As Boolean = Not fields.TaxReturnID.HasValue
        Dim edit As Boolean = fields.TaxReturnID.HasValue
        Dim IsNotValidNationality As Boolean = GeneralHelpers.ExactMatch(fields.IsNotValidNationality, True)

        ' OrElse skips reading SelectedDataRow when nothing is selected. For example, no selection
        ' gives True, a row whose IsYes is True gives False, and a row whose IsYes is False gives
        ' True.
        Dim NonUSPartnershipYNAnswerID_IsNotYes As Boolean = (Not fields.NonUSPartnershipYNAnswerIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(fields.NonUSPartnershipYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.IsYes), True))

        Dim TaxReturnStatusID_IsFinal As Boolean = GeneralHelpers.ExactMatch(fields.TaxReturnStatusID_IsFinal, True)

        Return New State(add,
                         edit,
                         IsNotValidNationality,
                         NonUSPartnershipYNAnswerID_IsNotYes,
                          TaxReturnStatusID_IsFinal)

    End Function

    ''' <summary>
    ''' Each control's state permission is reset first, so a condition that no longer holds stops
    ''' disabling it. The If blocks below only ever set Disabled, so any one true condition is
    ''' enough. ApplyPermissionType is called last, so each control receives the combined result
    ''' once.
    ''' </summary>
    Public Sub RefreshState()

        Try

            Dim fields As Fields = _cfg.Fields

            _currentState = GetState()

            fields.MainSaveButton.ControlPermissions.ResetState()

            fields.NonUSPartnershipNotesTextBox.ControlPermissions.ResetState()

            fields.NonUSPartnershipYNAnswerIDComboBox.ControlPermissions.ResetState()

            ' The notes box is disabled by an invalid nationality, an answer other than yes, or a
            ' final return. For example, a yes answer on a non-final return with a valid
            ' nationality leaves the notes at their reset permission.
            If _currentState.IsNotValidNationality Then
                fields.NonUSPartnershipNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            If _currentState.NonUSPartnershipYNAnswerID_IsNotYes Then
                fields.NonUSPartnershipNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            If _currentState.TaxReturnStatusID_IsFinal Then
                fields.NonUSPartnershipNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            ' The combo and the save button ignore the answer; only an invalid nationality or a
            ' final return disables them.
            If _currentState.IsNotValidNationality Then
                fields.NonUSPartnershipYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            If _currentState.TaxReturnStatusID_IsFinal Then
                fields.NonUSPartnershipYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            If _currentState.IsNotValidNationality Then
                fields.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            If _currentState.TaxReturnStatusID_IsFinal Then
                fields.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            fields.NonUSPartnershipNotesTextBox.ControlPermissions.ApplyPermissionType()

            fields.NonUSPartnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()

            fields.MainSaveButton.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex,
                                  ex.Message,
                                  ex.ParameterText,
                                  ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

#End Region

#Region " Button Events "

    ''' <summary>
    ''' Main_Save is attempted only while the button is enabled and after Main_PreSave returns True.
    ''' After success, IsCloseOnSave sets the dialog result to OK. If IsResetOnSave is False and
    ''' IsCloseOnSave is False, the screen is reloaded for the saved ID. If IsResetOnSave is True,
    ''' the screen is reloaded without copying the ID. The two blocks are independent, so with both
    ''' flags True the dialog result is set and the screen also refreshes.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim closeAfterSave As Boolean = True
        Dim fields As Fields = _cfg.Fields

        If fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If _cfg.DataBinder.Main_PreSave() Then

                Dim success As Boolean = _cfg.DataBinder.Main_Save()

                If success And closeAfterSave Then
                    If _cfg.IsCloseOnSave Then

                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK

                    ElseIf Not _cfg.IsResetOnSave Then

                        ' Clearing IsInitialised makes Configuration.Refresh reload the controls,
                        ' because its reload test begins with Not IsInitialised.
                        _cfg.IsInitialised = False
                        ' After the refresh, the spawn parameters carry the TaxReturnID the fields
                        ' hold now.
                        _cfg.SpawnParameters.TaxReturnID = fields.TaxReturnID
                        _cfg.Refresh()

                    End If
                End If
                If success And closeAfterSave Then
                    If _cfg.IsResetOnSave Then

                        _cfg.IsInitialised = False
                        _cfg.Refresh()

                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' The Cancel result is set before Close, so the caller sees Cancel whether or not anything was
    ''' changed.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim fields As Fields = _cfg.Fields
        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        _cfg.DialogForm.Close()

    End Sub

#End Region

End Class
End Namespace
