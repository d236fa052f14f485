' Runs an editor screen that imports a CSV of exchange rates. It turns key presses and combo
' changes into button permissions and runs the save path. The Configuration given to the
' constructor is the shared hub: it gives access to the screen fields, the custom import method,
' the dialog form and the abort flag. Saving flows from MainSaveButton_Click through
' Main_PreSave_Action into CustomMethods.Import, which calls RefreshState back here as the import
' starts and ends. Handlers that catch errors record them on the configuration and, in Finally,
' raise a critical screen error whenever the abort flag is set.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL

Namespace CSVImport_ExchangeRateDate.Editor
Public Class BusinessLogic

#Region " Fields "

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Last State built by RefreshState; it stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

#End Region

#Region " Properties "

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " KeyDown Actions "

    ''' <summary>
    ''' Maps function keys and Alt shortcuts onto the screen's buttons. F7 and F8 move focus,
    ''' passing False and True to the configuration's SelectNextControl. F12 and F11 only highlight
    ''' the save and cancel buttons.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S and Alt+C act only when the button is currently Enabled, so a hidden
                    ' button cannot be triggered from the keyboard. The handlers are called with
                    ' Nothing because neither of them reads sender or e.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs even when no exception was caught here, so an abort flag set earlier by other
            ' code also brings up the critical error at this point.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Control Events "

    Public Sub ExchangeRateSourceIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' Any change of source marks the bound data dirty, then recomputes whether Save
                ' may be shown.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Changed)

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Validation - Methods "

    ''' <summary>
    ''' Sets the modal permission of both buttons. Save is Enabled only while Main_IsValid holds,
    ''' for example after a source is chosen, and Invisible otherwise. Cancel is always left
    ''' Enabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType,
        Optional gridName As String = Nothing)

        Static lv_Main_IsValid As Boolean

        With _cfg.Fields
            Dim IsValid As Boolean = True
            Dim state_IsValid As Boolean = True

            If Not Main_IsValid() Then state_IsValid = False

            'The flag will keep track of the last valid changed state and then ensure that 
            'the form is valid if the data at least previously valid and still has focus
            'Introduced to prevent the ActiveControl being null which would throw a refresh error
            'when the flag is re-evaluated as not valid after the user re-focussed on a control
            'then clicked away to a non-data control (e.g. scrollbar) and then clicked save.
            'Validation should be OK in this scenario to perform the intended BL.

            If IsValid <> lv_Main_IsValid Then
                lv_Main_IsValid = IsValid
            End If

            If IsValid AndAlso state_IsValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

        End With

    End Sub

    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            ' The source combo holds a nullable value, and with no source selected the screen is
            ' invalid. Import later copies this value onto every imported row.
            If Not .ExchangeRateSourceIDComboBox.SelectedValue.HasValue Then Return False

            Return True

        End With

    End Function

#End Region

#Region " ScreenState "

    Protected Function GetState() As State

        With _cfg.Fields
            ' Builds a State from the import-in-progress flag, compared against True through
            ' ExactMatch.
            Return New State(TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.IsImportInProgress, True))
        End With

    End Function

    Public Sub RefreshState()

        Try
            With _cfg.Fields

                ' Called by CustomMethods.Import when an import starts and again on its failure
                ' and cancel paths, so the combo lock follows the flag.
                _currentState = GetState()

                With .MainSaveButton
                    ' Resetting first clears any state permission left from an earlier call, so
                    ' the read-only lock applied below is removed once the import flag is cleared.
                    .ControlPermissions.ResetState()

                End With

                With .ExchangeRateSourceIDComboBox
                    .ControlPermissions.ResetState()

                End With

                ' While an import runs, the source cannot be changed. This keeps the value stamped
                ' onto the rows fixed during the import.
                If _currentState.IsImportInProgress Then
                    .ExchangeRateSourceIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadonlyControl
                End If

                ' The reset and state permissions only take effect on the controls once they are
                ' applied.
                .ExchangeRateSourceIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " Common Screen Version Events "   '- Typically the same across multiple screen types (e.g. editor, search)

#Region " ButtonEvents "

    Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

        Dim stayOnScreen As Boolean = True
        Dim proceed As Boolean

        With _cfg.Fields

            ' Re-checks the permission because KeyDown and the button both lead here.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                proceed = _cfg.BusinessLogic.Main_PreSave_Action()

                If proceed Then
                    Const RESET_ON_SAVE As Integer = 1
                    Dim saveAction As Integer = RESET_ON_SAVE

                    ' In VB, CInt(True) is -1, so 1 And -1 gives 1 and this block runs. saveAction
                    ' equals RESET_ON_SAVE, so the second block runs as well.
                    If (RESET_ON_SAVE And CInt(stayOnScreen)) <> 0 Then
                        ' With close-on-save the dialog ends with OK. Otherwise, unless
                        ' reset-on-save is set, clearing IsInitialised before Refresh reloads the
                        ' screen.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf _cfg.IsResetOnSave = False Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                    If (saveAction And CInt(stayOnScreen)) <> 0 Then
                        ' Reset-on-save also reinitialises the screen. If both close-on-save and
                        ' reset-on-save are set, the screen refreshes after the OK result is set.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End If

        End With

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

        With _cfg.Fields
            ' Setting DialogResult before Close lets the caller see Cancel.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With

    End Sub

#End Region

#End Region

#Region " Actions "

#Region " OnDemand Actions "

    Friend Sub PostInitialise_Action()

        With _cfg.Fields
            ' Runtime permissions combine with the modal and state permissions set elsewhere; here
            ' both buttons start out usable after initialisation.
            .MainSaveButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            .MainCancelButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        End With

    End Sub

#End Region

#Region " Required Actions "

    Friend Function Main_PreSave_Action() As Boolean

        With _cfg.Fields
            ' Shows the hourglass and hides both buttons before the import, so neither can be
            ' clicked while Import runs on the UI thread and pumps messages for its progress text.
            RalnoRo.WinForms.Helpers.MousePointerHelper.ShowUIHourGlass()
            .MainSaveButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            .MainCancelButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainCancelButton.ControlPermissions.ApplyPermissionType()

            Dim result As TELRAREL.Common.Structures.ICustomMethodResult = _cfg.CustomMethods.Import
            RalnoRo.WinForms.Helpers.MousePointerHelper.HideUIHourGlass()

            ' On failure, the buttons come back so the user can retry or cancel. On success, they
            ' stay hidden until MainSaveButton_Click refreshes or closes the screen.
            If Not result.Success Then
                If result.HasMessage Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserMessage)
                End If

                .MainSaveButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                .MainCancelButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
            End If

            Return result.Success
        End With

    End Function

#End Region

#End Region

End Class
End Namespace
