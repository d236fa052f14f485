' Runs the behaviour of the office details screen: keyboard shortcuts, marking the bound data
' dirty when an editable control changes, showing or hiding save and cancel, and locking the rest
' of the application while changes are unsaved. Every method works through the shared
' Configuration object, which supplies the screen, its fields, the data binder and the
' abort-and-close flag. Most public handlers catch any exception, record it as an abort on the
' configuration, and then let the main form report a critical error for this screen. The screen
' state comes from whether an office ID is present (add or edit) and from the IsEUST value, which
' decides whether two engagement letter terms boxes can be edited. Save runs PreSave, then Save,
' then a refresh; cancel either reloads an existing office or closes the screen for a new one.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Office.Search
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers

Namespace Office.Details

Public Class BusinessLogic
        ''' <summary>
        ''' Set once in the constructor and shared by every handler; it is the only route to fields,
        ''' the data binder and the abort state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stays Nothing until RefreshState first runs, so anything reading CurrentState before
        ''' that gets Nothing.
        ''' </summary>
        Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub 'New

    ''' <summary>
    ''' Only the first matching key branch runs. F7 and F8 call SelectNextControl from the active
    ''' control, with False and True respectively.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    .SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    .SelectNextControl(_cfg.Screen.ActiveControl, True)
                ' F12 Main Save
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 only moves focus to the save button and does not save; it does nothing
                    ' unless the Main tab is selected.
                    If .Fields.Tabs.SelectedTab = "Main" Then .Fields.MainSaveButton.Select()
                ' Alt+S Main Save
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso _
                       .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainSaveButton.Select()
                        ' The click handler never reads sender or e, so passing Nothing is enough;
                        ' it checks the button permission again itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ' F11 Main Cancel
                ElseIf e.KeyCode = Keys.F11 Then
                    ' F11, like F12, only focuses the button and performs no cancel.
                    If .Fields.Tabs.SelectedTab = "Main" Then .Fields.MainCancelButton.Select()
                ' Alt+C Main Cancel
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' CancelButton_Click has no permission check of its own, so this Enabled test
                    ' is the only gate for the Alt+C path.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _
                       .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch s As ScreenDataException
            ' ScreenDataException carries parameter text and a user-facing message, which are
            ' passed on with the abort; any other exception passes only itself.
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' The flag is tested whether or not this call raised anything, so an abort already set
            ' on the configuration is also reported here.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Each change handler in this class follows the same pattern. Any change counts as an edit,
    ''' even one that puts back the original value, because nothing compares old and new.
    ''' </summary>
    Public Sub CurrencyIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' IsDirty must be set before the refresh, because Main_RefreshControlPermissions
                ' reads it to decide save, cancel and modality.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EmailRemoteServerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' TextChanged fires on every keystroke, so this refresh runs once per character; the wasDirty
    ''' comparison keeps the application-wide lock to the first change only.
    ''' </summary>
    Public Sub EmailSignatureTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngagementLetterAcceptanceTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngagementLetterAcceptanceURLTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngagementLetterInformationTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngagementLetterInformationURLTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngagementLetterTermsEmailTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngagementLetterTermsInfoTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngagementLetterTermsTextTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub EngagementLetterTermsURLTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the other change handlers: flag the binder dirty, then refresh permissions
    ''' so that save and cancel appear.
    ''' </summary>
    Public Sub PhoneNoTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ControlChange)
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Neither parameter is read in the body. The result depends only on the binder's IsDirty, the
    ''' remembered wasDirty and whether OfficeID has a value.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields
            ' A Static local in an instance method is kept per BusinessLogic instance and starts
            ' False. Example: the first edit gives isDirty True against wasDirty False, so the
            ' lock is applied; later edits match and skip it; once IsDirty returns to False, the
            ' next call unlocks.
            Static wasDirty As Boolean
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim sPT As PermissionType

            If isDirty <> wasDirty Then
                wasDirty = isDirty
                ' While dirty, the main form becomes modal and other windows and both menus are
                ' disabled, so the user cannot leave with unsaved changes.
                App.MainForm.IsModal = isDirty
                If isDirty Then
                    sPT = PermissionType.Disabled
                Else
                    sPT = PermissionType.Enabled
                End If
                App.MainForm.SetNonActiveWindows(sPT)

                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = sPT
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = sPT
            End If

            ' isValid is always True here, so Save is shown exactly when the data is dirty.
            Dim isValid As Boolean = True

            If isDirty AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If
            ' For a new office, with no OfficeID, Cancel stays enabled even when nothing has
            ' changed, so the user can leave an empty add screen. For an existing office it is
            ' hidden until an edit is made.
            If isDirty OrElse Not .OfficeID.HasValue Then
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If
        End With
    End Sub

    ''' <summary>
    ''' Add and Edit are always opposites, both taken from OfficeID.HasValue. IsNotEUST comes from
    ''' GeneralHelpers.ExactMatch against False, not from a plain negation, so its result follows
    ''' that helper's comparison.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Add:=Not .OfficeID.HasValue, _
                             Edit:= .OfficeID.HasValue, _
                             isNotEUST:=GeneralHelpers.ExactMatch(.IsEUST, False))
        End With
    End Function

    ''' <summary>
    ''' The order is reset, then set state permissions, then apply. Resetting first means a Disabled
    ''' state from an earlier call does not linger after IsEUST changes.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                .MainTab.ControlPermissions.ResetState()
                .EngagementLetterTermsEmailTextTextBox.ControlPermissions.ResetState()
                .EngagementLetterTermsInfoTextTextBox.ControlPermissions.ResetState()

                ' When IsNotEUST holds, both engagement letter terms email and info boxes are
                ' disabled; otherwise they keep whatever permission remains after the reset.
                If _currentState.IsNotEUST Then
                    .EngagementLetterTermsEmailTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.IsNotEUST Then
                    .EngagementLetterTermsInfoTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                ' Applying only after the state permissions are set makes the controls show the
                ' new state in one step.
                .EngagementLetterTermsEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .EngagementLetterTermsInfoTextTextBox.ControlPermissions.ApplyPermissionType()

                ' The tab is reset first and applied last, so the two text boxes inside it are
                ' settled before the tab's own permission is applied.
                .MainTab.ControlPermissions.ApplyPermissionType()
            End With

        Catch s As ScreenDataException
            _cfg.SetAbortAndClose(CType(s, Exception), s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The Enabled check uses AndAlso, so Main_PreSave is not called while the button is disabled
    ''' or hidden.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim showMsg As Boolean = True

        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _
             _cfg.DataBinder.Main_PreSave Then

            ' showMsg is always True, so the screen refreshes whenever Main_Save returns True.
            ' Because And does not short-circuit, Main_Save is always called once this branch is
            ' reached.
            If _cfg.DataBinder.Main_Save() And showMsg Then _cfg.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' For an existing office, Refresh reloads the screen and discards edits. For a new one, dirty
    ''' is cleared first so the permission refresh sees the change from dirty to clean; that refresh
    ''' is the step in this class that re-enables other windows and menus before the screen closes.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _cfg.Fields.OfficeID.HasValue Then
            _cfg.Refresh()
        Else
            _cfg.DataBinder.IsDirty = False
            Main_RefreshControlPermissions(UserInteractionType.ControlCancelled)
            Global.RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
        End If
    End Sub

End Class


End Namespace
