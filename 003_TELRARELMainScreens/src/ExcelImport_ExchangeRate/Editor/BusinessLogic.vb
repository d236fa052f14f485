' Handles the import dialog's keyboard shortcuts, button permissions and its Save and Cancel
' actions, reading every control and setting through the shared Configuration. Saving goes through
' MainSaveButton_Click, which asks Main_PreSave_Action to lock both buttons, run
' CustomMethods.Import and unlock them again on failure. On success the dialog either closes with
' OK or resets itself through Configuration.Refresh. Shortcuts and clicks end in the same
' handlers, and an exception in KeyDown becomes an abort-and-close that shows the critical error
' screen.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures


Namespace ExcelImport_ExchangeRate.Editor

Public Class BusinessLogic

    'Configuration Connection
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus through the tab order with wrap-around. F12 and F11 only highlight a
    ''' button, while Alt+S and Alt+C act on it, and only when its current permission is full
    ''' access, so a locked button cannot be triggered from the keyboard.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg

            Try
                'F7
                If e.KeyCode = Keys.F7 Then
                    'Selects next control
                    .SelectNextControl(.Screen.ActiveControl, isForward:=True)
                ElseIf e.KeyCode = Keys.F8 Then
                    'Selects previous control
                    .SelectNextControl(.Screen.ActiveControl, isForward:=False)
                ElseIf e.KeyCode = Keys.F12 Then
                    'Save
                    .Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    'Save
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowFullAccess Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    'Cancel
                    .Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    'Cancel
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowFullAccess Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            Catch fileEx As Structures.ScreenDataException
                .SetAbortAndClose(fileEx,, fileEx.ParameterText, fileEx.UserErrorMessage)
            Catch ex As Exception
                .SetAbortAndClose(ex)
            Finally
                ' The Finally block runs after either Catch, so the critical error screen appears
                ' once, whichever exception was recorded.
                If .IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Save gets full modal access only when both import flags are True; both start True here, so
    ''' Save is enabled and m_IsCanAdd ends True. Cancel is always given full access.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            Dim canImport As Boolean = True
            Dim canImportL4IncludedInId As Boolean = True
            'SaveButton
            If (canImport <> m_IsCanAdd) Then m_IsCanAdd = canImport
            If canImport AndAlso canImportL4IncludedInId <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AllowFullAccess
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            End If

            'CancelButton
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.AllowFullAccess

        End With

    End Sub


    Private m_IsCanAdd As Boolean


    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

        Dim disableScreen As Boolean = True

        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowFullAccess AndAlso _cfg.BusinessLogic.Main_PreSave_Action() Then
            Dim formResult As Int32 = 1
            Dim formCloseResult As Int32 = 1

            ' disableScreen is True, which VB converts to -1 as an Integer, so 1 And -1 = 1 and
            ' both blocks run. Only one outcome follows: with IsCloseOnSave set (the default) the
            ' dialog returns OK. Otherwise clearing IsInitialised makes Refresh rebind the
            ' controls and rerun PostInitialise_Action, which re-enables the buttons that
            ' Main_PreSave_Action left locked.
            If ((formCloseResult And disableScreen) <> 0) Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
            If ((formResult And disableScreen) <> 0) Then
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End If

    End Sub

    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields

            ' Setting DialogResult to Cancel before Close lets the caller of the dialog tell a
            ' cancel apart from the OK set after a successful save.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With

    End Sub


    ''' <summary>
    ''' Restores runtime full access to both buttons; Refresh calls it only while IsInitialised is
    ''' False, that is on first load and after a reset on save.
    ''' </summary>
    Friend Sub PostInitialise_Action()
        'Controls Enabled Or Disabled on Load

        With _cfg.Fields
            .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowFullAccess
            .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowFullAccess

        End With

    End Sub

    Friend Function Main_PreSave_Action() As Boolean

        With _cfg.Fields

            MousePointerHelper.ShowUIHourGlass()


            ' Applying the permissions at once, before the import starts, keeps both buttons
            ' locked while the import pumps messages for its progress updates, so a second click
            ' cannot start another import.
            .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.NoAccess
            .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.NoAccess

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainCancelButton.ControlPermissions.ApplyPermissionType()

            Dim result As ICustomMethodResult = _cfg.CustomMethods.Import()

            MousePointerHelper.HideUIHourGlass()    'tried setting this higher up, but had issues; so set it here but needs to be hidden inside any post-save logic that takes a while

            If Not result.Success Then
                If result.HasMessage Then
                    MessageBoxHelper.ShowOK(result.UserMessage, False)
                End If
                ' Only a failed import unlocks the buttons here; after success they stay locked
                ' until the dialog closes or Refresh reruns PostInitialise_Action.
                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowFullAccess
                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowFullAccess
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()

            End If

            Return result.Success

        End With

    End Function


End Class
End Namespace
