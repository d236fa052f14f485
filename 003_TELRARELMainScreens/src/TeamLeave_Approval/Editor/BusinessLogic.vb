' Handles keyboard shortcuts, permission refresh, saving, cancelling and traffic-light colouring
' for a team leave approval editor dialog, all through the shared Configuration, whose Fields,
' DataBinder, DialogForm and SpawnParameters it reads and changes. KeyDown and RefreshState catch
' every exception and mark the screen for abort and close. Their Finally blocks then report the
' critical error to MainForm. RefreshState derives an Add or Edit state from whether TeamLeaveID
' has a value. Saving runs PreSave and then Save on the DataBinder, and afterwards either closes
' the dialog with OK or forces the screen to refresh.
Imports System.Windows.Forms

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Imports RalnoRo.WinForms.Messages


Namespace TeamLeave_Approval.Editor
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only RefreshState assigns this, so it stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)

        Me._cfg = config

    End Sub

    ''' <summary>
    ''' F7 and F8 move focus away from the active control and differ only in the Boolean they pass.
    ''' F12 and F11 only highlight a button, whereas Alt+S and Alt+C run the save or cancel handler,
    ''' and only when that button currently has Edit permission.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    Me._cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                        .Fields.MainSaveButton.Select()
                        ' The handler never reads its sender or event arguments, so passing
                        ' Nothing is enough here.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    Me._cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As ScreenDataException
            ' ScreenDataException is caught before the general Exception so its parameter text and
            ' user message reach the abort.
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Catch all Unspecified Exceptions
            Me._cfg.SetAbortAndClose(ex)
        Finally
            ' This runs on every exit, so an abort flag set anywhere earlier is also reported
            ' here.
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Both parameters are unused. With inDataPermission and newKeyValue fixed at True, Save always
    ''' gets Edit and Cancel is captioned "&amp;Cancel". The ReadOnly and ResetCaption branches
    ''' would only apply if those flags became False.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            ' Set Functional Permission for main SaveButton according to 
            ' some combination of existing functional and data permissions 
            ' with respect to the Main area of the screen and user interaction type
            Dim inDataPermission = True

            Dim newKeyValue = True
            ' A Static local in an instance method keeps its value per instance between calls.
            Static lastInDataPermission As Boolean
            If inDataPermission <> lastInDataPermission Then
                lastInDataPermission = inDataPermission
            End If

            If inDataPermission AndAlso newKeyValue Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If

            If Not inDataPermission Then
                .MainCancelButton.ResetCaption()
            Else
                ' The ampersand makes C the access key, which matches the Alt+C handling in
                ' KeyDown.
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel stays editable whatever the data permission is, so the dialog can always be
            ' left.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

        End With

    End Sub

    ''' <summary>
    ''' Exactly one flag is True: Add when TeamLeaveID is empty, Edit once it has a value.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(
                Add:=Not .TeamLeaveID.HasValue,
                Edit:=.TeamLeaveID.HasValue)
        End With

    End Function

    Public Sub RefreshState()

        Try
            With _cfg.Fields

                ' Set Current State
                Me._currentState = GetState()

                ' Refresh Control Permission settings 
                ' so functional & data permission issues are applied
                .MainSaveButton.ControlPermissions.ResetState()
                ' The permission state is reset before being applied again, so the Save button
                ' reflects the state computed just above.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Catch all Unspecified Exceptions
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try

    End Sub


    '===========================================================================================
    ' Editor Presentation Logic
    '===========================================================================================

    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

        ' This is the default Save Button Click logic that is used for all DialogForms
        ' and gets called from the SaveButton.ButtonClick event.
        ' Please refer to the documentation and examples in the Button ButtonClick event in the Screen 
        ' If you wish to override the default behaviour.

        ' Main data always updates immediately
        Dim uiResult As Boolean = True

        With _cfg.Fields

            ' Always check permission - in case VisibleButton SaveButton.PerformClick was called
            '  via the Hotkey
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                ' If PreSave returns False, nothing is saved and the dialog stays open unchanged.
                If _cfg.DataBinder.Main_PreSave() Then

                    Dim dataResult As Boolean = _cfg.DataBinder.Main_Save()

                    ' uiResult is always True here, so the outcome depends only on dataResult.
                    If dataResult And uiResult Then
                        ' CloseOnSave ends the dialog with OK. Otherwise, unless ResetOnSave is
                        ' set, the current TeamLeaveID is copied into SpawnParameters before
                        ' refreshing, so the reload uses the saved record's key.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                ' Force Grid Refresh
                                _cfg.IsInitialised = False

                                ' In a CloseOnSave, we don't care what our PrimaryKeyValue is, as 
                                '  the Screen is closing, and we can exploit this in an
                                ' OK Dialog to prevent re-IsData
                                _cfg.SpawnParameters.TeamLeaveID = .TeamLeaveID

                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    ' For example, with IsCloseOnSave False and IsResetOnSave True, the block
                    ' above does nothing, and this one refreshes without copying the key. If both
                    ' flags are True, the OK result is set and the screen also refreshes.
                    If dataResult And uiResult Then
                        If _cfg.IsResetOnSave Then
                            ' Force Grid Refresh
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If
            End If

        End With

    End Sub

    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields
            ' The result is set before closing so the caller sees Cancel.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With

    End Sub


    '===========================================================================================
    ' User Defined Control Logic
    '===========================================================================================

    Friend Sub ApplyTrafficLight()

        With _cfg.Fields
            ' Each of the five boxes first gets a Nothing foreground and the background for index
            ' 12. If TrafficLightID has a value, for example 3, both are replaced with the colours
            ' for 3. ApplyPermissionType is then called for each box after its colours are set.
            .LeaveTypeNameTextBox.ForeColor = Nothing
            .LeaveTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID.HasValue Then
                .LeaveTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .LeaveTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .LeaveTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .LeaveYearTextBox.ForeColor = Nothing
            .LeaveYearTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID.HasValue Then
                .LeaveYearTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .LeaveYearTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .LeaveYearTextBox.ControlPermissions.ApplyPermissionType()
            .TeamLeaveTextTextBox.ForeColor = Nothing
            .TeamLeaveTextTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID.HasValue Then
                .TeamLeaveTextTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .TeamLeaveTextTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .TeamLeaveTextTextBox.ControlPermissions.ApplyPermissionType()
            .WarningTextTextBox.ForeColor = Nothing
            .WarningTextTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID.HasValue Then
                .WarningTextTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .WarningTextTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .WarningTextTextBox.ControlPermissions.ApplyPermissionType()
            .WorkingDayCountTextBox.ForeColor = Nothing
            .WorkingDayCountTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID.HasValue Then
                .WorkingDayCountTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .WorkingDayCountTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .WorkingDayCountTextBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub


End Class
End Namespace
