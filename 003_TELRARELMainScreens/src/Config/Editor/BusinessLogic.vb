' Runs a configuration editor screen: it tracks edits, enables or disables the Save and Cancel
' buttons, maps keyboard shortcuts, and drives the save sequence. Both classes share one
' Configuration object passed to their constructors, which holds the fields, data binder, dialog
' form and flags. Every field-change handler marks the data binder dirty and calls
' Main_RefreshControlPermissions, which enables Save only when the data is dirty and a ConfigID is
' present. MainSaveButton_Click runs the binder's pre-save, then CustomMethods.Main_PreSave (a
' confirmation for a website offline toggle), then the save, a close or refresh,
' CustomMethods.Main_PostSave, and finally an optional reset. Unexpected errors in handlers go to
' SetAbortAndClose, and MainForm.ScreenCriticalError is then raised when the abort flag is set.
#Region " Usings "

Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

#End Region

Namespace Config.Editor

    ''' <summary>
    ''' Save hooks that MainSaveButton_Click calls before and after Main_Save. They compare the
    ''' offline checkbox with PrevIsWebsiteOffline so the user is only prompted or told when that
    ''' setting actually changes.
    ''' </summary>
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns success without a prompt when the checkbox still equals PrevIsWebsiteOffline.
        ''' Otherwise it asks for confirmation, and any answer other than Yes returns
        ''' CustomMethodCancel. MainSaveButton_Click then exits before Main_Save, so nothing is
        ''' written.
        ''' </summary>
        Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                If .IsWebsiteOfflineCheckBox.IsChecked <> .PrevIsWebsiteOffline Then
                    Dim msg As String = String.Empty
                    ' The wording depends on the new checked state. Checked means the website is
                    ' being taken offline; unchecked means it is being put back online.
                    If .IsWebsiteOfflineCheckBox.IsChecked Then
                        msg = $"Are you sure you want to take the website offline?{vbNewLine}{vbNewLine}" & _
                              "Clients will not be able to login or access TDO questionnaires."
                    Else
                        msg = $"Are you sure you want to put the website back online?{vbNewLine}{vbNewLine}" & _
                              "Clients will be able to login and access TDO questionnaires."
                    End If

                    Dim dr As DialogResult = MessageBoxHelper.ShowYesNo(msg, False)
                    If dr <> DialogResult.Yes Then Return New CustomMethodCancel
                End If
            End With

            Return New CustomMethodSuccess

        End Function

        ''' <summary>
        ''' isTabSuccess is the result of Main_Save passed in by MainSaveButton_Click. A failed save
        ''' therefore shows nothing, even when the checkbox differs from PrevIsWebsiteOffline. This
        ''' method always returns success with no message of its own.
        ''' </summary>
        Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult

            With _cfg.Fields
                If isTabSuccess Then
                    If .IsWebsiteOfflineCheckBox.IsChecked <> .PrevIsWebsiteOffline Then
                        Dim msg As String = "The website is now {0}"
                        ' For example, a checked box after a successful save shows "The website is
                        ' now offline".
                        MessageBoxHelper.ShowOK(String.Format(msg, If(.IsWebsiteOfflineCheckBox.IsChecked, "offline", "online")), False)
                    End If
                End If
            End With

            Return New CustomMethodSuccess

        End Function

    End Class


    ''' <summary>
    ''' Event handlers and state logic for the editor screen. Each one works through the shared
    ''' Configuration, so its fields, data binder and flags must be set up before these handlers
    ''' fire.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only RefreshState assigns this. It stays Nothing until RefreshState has run at least
        ''' once.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState() As State
            Get
                Return Me._currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 moves focus forward and F8 moves it backward; the second argument to
        ''' SelectNextControl picks the direction. F12 and F11 only highlight their buttons. Alt+S
        ''' and Alt+C run the click handlers, but only when that button's current permission is
        ''' Enabled, so a disabled Save cannot be triggered from the keyboard.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then ' F7 is pressed => SelectNextControl
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then ' F8 is pressed => SelectNextControlBackward
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt = True And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' sender and e are passed as Nothing. The CustomMethods hooks that
                            ' receive them ignore both values, so the keyboard path behaves like a
                            ' mouse click.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user-facing message to
                ' SetAbortAndClose; any other exception passes only itself. The Finally block
                ' checks IsAbortAndClose whether or not an exception occurred here, so an abort
                ' flag set earlier is also reported. Every handler below repeats this pattern.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Each field handler marks the binder dirty on any change, then refreshes the button
        ''' permissions. A change that restores the original value still leaves the screen dirty
        ''' until a save or refresh.
        ''' </summary>
        Public Sub CurrentDateTimeDateTimePicker_ValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub EngagementLetterCCEmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub ETOTaxReturnNotificationEmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub EUSTTaxReturnNotificationEmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub FFTaxReturnNotificationEmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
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
        ''' Toggling the checkbox only marks the screen dirty. The offline confirmation is deferred
        ''' to Main_PreSave, which runs when Save is pressed.
        ''' </summary>
        Public Sub IsWebsiteOfflineCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub TestEmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub TrainingTaxReturnNotificationEmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)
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
        ''' Recomputes the button states from the binder's IsDirty flag and Main_IsValid. For
        ''' example, dirty with no ConfigID gives Save Disabled, and dirty with a ConfigID gives
        ''' Save Enabled. Cancel is always enabled. When the screen is dirty its caption becomes
        ''' "&amp;Cancel"; when it is clean, ResetCaption restores the button's default caption.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(
            userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Static lastDirty As Boolean

            With _cfg.Fields
                Dim dirty As Boolean = _cfg.DataBinder.IsDirty
                Dim valid As Boolean = True

                If Not Main_IsValid() Then valid = False

                'Dirty effects the cancel button caption, so do it first
                If Not lastDirty = dirty Then
                    lastDirty = dirty
                End If

                If dirty AndAlso valid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                If Not dirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            End With

        End Sub

        ''' <summary>
        ''' The only validity rule is that ConfigID has a value. The contents of the email and date
        ''' fields are not checked here, so an empty text box does not block Save.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            If Not _cfg.Fields.ConfigID.HasValue Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Builds State from ConfigID alone. The first argument is True when ConfigID is missing
        ''' and the second is True when it is present, so the two values are always opposite.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                    Not .ConfigID.HasValue,
                    .ConfigID.HasValue
                    )
            End With
        End Function

        ''' <summary>
        ''' Caches the current State first, then resets the Save button's permission state and
        ''' applies it. This puts the button back to its initial permitted state independently of
        ''' the dirty-driven ModalPermissionType.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    Me._currentState = Me.GetState

                    'set the buttons according to the initial permitted state
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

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
        ''' The permission check is repeated here so a direct call, such as the Alt+S path, cannot
        ''' save while Save is disabled. A False result from the binder's Main_PreSave skips the
        ''' whole sequence without a message.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim result As Boolean = True 'The manual save procedure result
            Dim doContinueByResult As Boolean = True 'continue with all operations after the save

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                    AndAlso _cfg.DataBinder.Main_PreSave() Then 'Data Can be saved

                    'CUSTOM METHODS
                    'PRE SAVE (evaluate a returned custom method result message)
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                        ' A failed pre-save hook aborts before Main_Save. Its UserMessage is shown
                        ' only when the result carries one; the offline-confirmation cancel
                        ' carries none, so the user sees no second dialog.
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then

                                'NOTE: Custom Message Convention!
                                'Use custom messaging formats over MessageBoxHelper defaults
                                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                            End If
                            Exit Sub
                        End If
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        ' A throwing pre-save hook is logged and shown, and the save does not
                        ' happen.
                        MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                        Exit Sub
                    End Try

                    'SAVE

                    result = _cfg.DataBinder.Main_Save()
                    ' After a successful save there are three outcomes. Close-on-save sets the
                    ' dialog result to OK. Reset-on-save is deferred until after the post-save
                    ' hook. Otherwise the screen is refreshed at once.
                    If result And doContinueByResult Then

                        'AFTER SAVE STATE (close, reset, refresh)
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                'Refresh
                                _cfg.IsInitialised = False
                                ' The saved ConfigID is copied into the spawn parameters, and
                                ' IsInitialised is cleared before Refresh, so the refresh reloads
                                ' the same record.
                                _cfg.SpawnParameters.ConfigID = .ConfigID
                                _cfg.Refresh()
                            End If
                        End If

                    End If

                    'CUSTOM METHODS
                    'POST SAVE   (do not return a message as the code may have been called from somewhere else)
                    Try
                        ' The post-save hook runs even when Main_Save returned False, and the
                        ' result is passed in so the hook can tell the two cases apart. In the
                        ' refresh path the hook runs after Refresh, so it reads field values from
                        ' the reloaded screen.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, result)

                        If _cfg.CustomMethodResult.HasMessage Then

                            'NOTE: Custom Message Convention!
                            'Use custom messaging formats over MessageBoxHelper defaults
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                        End If
                    Catch ex As Exception
                        ' A throwing post-save hook is only logged, with no message to the user.
                        ' Exiting here also skips the reset step below, although the data has
                        ' already been saved.
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try

                    'Same check as before, but allow for the post save custom method to change the operation
                    If result And doContinueByResult Then
                        ' The reset comes after the post-save hook, so Main_PostSave still sees
                        ' the checkbox and PrevIsWebsiteOffline values from before the reset.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If
            End With

        End Sub

        ''' <summary>
        ''' Sets the dialog result to Cancel and closes the form without calling any save path, so
        ''' unsaved edits are discarded.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With

        End Sub

    End Class

End Namespace
