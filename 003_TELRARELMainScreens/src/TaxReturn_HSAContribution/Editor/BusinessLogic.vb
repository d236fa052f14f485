' Drives the HSA contribution editor screen. It turns key presses and field changes into updates
' of the shared configuration object. Each field change marks the data binder dirty and recomputes
' the save and cancel button permissions. A change of the yes/no answer also rebuilds the screen
' state, which sets each control read-only according to rules and then applies the result. Save
' and cancel close, reload or reset the dialog through the configuration. Each event handler sends
' failures to the same abort-and-close path, which raises a critical screen error.
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.DAL.Silos
Imports Security = RalnoRo.WinForms.Security

Namespace TaxReturn_HSAContribution.Editor
Public Class BusinessLogic

#Region " Class Variables "
    ''' <summary>
    ''' Shared screen configuration: fields, data binder, dialog form and abort flags. Every handler
    ''' here reads from it or writes to it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Holds the result of the latest RefreshState call and stays Nothing until the first one.
    ''' </summary>
    Private _currentState As State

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

#Region " Public Functions + Methods "

    ''' <summary>
    ''' F7 and F8 move focus in opposite directions. F12 and F11 only highlight the save and cancel
    ''' buttons. Alt+S and Alt+C run the matching click handler, but only if that button's current
    ''' permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                ' The branches are tested in order, so a plain F-key match is taken before any Alt
                ' combination is checked.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With

        Catch sdex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs even after a handled exception, so any abort flag set in the catch blocks leads
            ' straight to the critical-error screen.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub HSAContributionAmtTextBox_TextChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                'SET DATA BINDER DIRTY
                _cfg.DataBinder.IsDirty = True

                'REFRESH CONTROL PERMISSIONS
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With

        Catch sdex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Whatever the new selection is, including none, both the amount and the coverage type are
    ''' cleared. The answer is marked dirty and the permissions are refreshed before RefreshState
    ''' reapplies the read-only rules for the new answer.
    ''' </summary>
    Public Sub HSAContributionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If .HSAContributionYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .HSAContributionAmtTextBox.Value = Nothing
                End If
                If .HSAContributionYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .HSAContributionAmtTextBox.Value = Nothing
                End If

                If .HSAContributionYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .HSACoverageTypeIDComboBox.SelectedValue = Nothing
                End If
                If .HSAContributionYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .HSACoverageTypeIDComboBox.SelectedValue = Nothing
                End If

                'SET DATA BINDER DIRTY
                _cfg.DataBinder.IsDirty = True

                'REFRESH CONTROL PERMISSIONS
                Main_RefreshControlPermissions(UserInteractionType.None)

                'REFRESH STATE
                RefreshState()
            End With

        Catch sdex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    Public Sub HSACoverageTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                'SET DATA BINDER DIRTY
                _cfg.DataBinder.IsDirty = True

                'REFRESH CONTROL PERMISSIONS
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With

        Catch sdex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Save is enabled exactly when the binder is dirty, because currValid is never set to anything
    ''' but True. Cancel is always enabled. While there are unsaved changes its caption becomes
    ''' "&amp;Cancel", and otherwise it is reset. The two parameters are accepted but not read here.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            ' SET DIRTY STATES
            Dim currDirty As Boolean = _cfg.DataBinder.IsDirty
            ' The Static local keeps its value between calls on the same instance and follows the
            ' last dirty flag seen.
            Static prevDirty As Boolean
            Dim currValid As Boolean = True
            If currDirty <> prevDirty Then prevDirty = currDirty
            ' SAVE
            If currDirty AndAlso currValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
            End If
            ' CANCEL
            If Not currDirty Then
                .MainCancelButton.ResetCaption()
            Else : .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        End With
    End Sub


#Region " STATES (Refresh Begin) "
    ''' <summary>
    ''' Builds the state flags from the current field values. Add and Edit depend only on whether
    ''' TaxReturnID is Nothing.
    ''' </summary>
    Protected Function GetState() As State
        ' STATE CONDITION DEFINITIONS
        With _cfg.Fields
            ' IsNotYes is True when nothing is selected, or when the selected row's IsYes field
            ' does not exactly match True. For example, a row with IsYes = False gives IsNotYes =
            ' True.
            Return New State(Add:=.TaxReturnID Is Nothing,
                             Edit:=.TaxReturnID IsNot Nothing,
                             HSAContributionYNAnswerID_IsNotYes:=(.HSAContributionYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not Common.Helpers.ExactMatch(.HSAContributionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.IsYes), True)),
                             IsNotValidNationality:=Common.Helpers.ExactMatch(.IsNotValidNationality, True),
                             TaxReturnStatusID_IsFinal:=Common.Helpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
        End With
    End Function
#End Region

#Region " REFRESH STATE "
    ''' <summary>
    ''' Recomputes and stores the current state, then rebuilds the state permissions of the four
    ''' controls from scratch.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                ' DECLARE CURRENT STATE
                _currentState = GetState()

                ' STATE PERMISSIONS
                .MainSaveButton.ControlPermissions.ResetState()
                ' Resetting first stops a ReadOnly flag left from the previous state from lasting
                ' after its condition has cleared.
                .HSAContributionAmtTextBox.ControlPermissions.ResetState()
                .HSAContributionYNAnswerIDComboBox.ControlPermissions.ResetState()
                .HSACoverageTypeIDComboBox.ControlPermissions.ResetState()

                ' For each control, the rules below only ever raise it to ReadOnly, so any single
                ' true condition is enough. Amount and coverage type also lock when the answer is
                ' not Yes, but the answer combo itself does not, so the user can still switch it
                ' to Yes.
                If _currentState.HSAContributionYNAnswerID_IsNotYes Then .HSAContributionAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.IsNotValidNationality Then .HSAContributionAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.TaxReturnStatusID_IsFinal Then .HSAContributionAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.IsNotValidNationality Then .HSAContributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.TaxReturnStatusID_IsFinal Then .HSAContributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.HSAContributionYNAnswerID_IsNotYes Then .HSACoverageTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.IsNotValidNationality Then .HSACoverageTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.TaxReturnStatusID_IsFinal Then .HSACoverageTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                ' Save locks only for an invalid nationality or a final return. Otherwise its
                ' enabled state comes from the dirty flag in Main_RefreshControlPermissions.
                If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                ' Applying after all rules are set means each control is updated once with its
                ' combined result.
                .HSAContributionAmtTextBox.ControlPermissions.ApplyPermissionType()
                .HSAContributionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .HSACoverageTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch sdex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region

#End Region

#Region " SCREEN CONTROL EVENT HANDLERS "

    ''' <summary>
    ''' Quits without action unless save is currently Enabled and PreSave succeeds. doCancel is
    ''' always True here, so the branches below depend only on saveResult and the configuration
    ''' flags.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim doCancel As Boolean = True
        With _cfg.Fields
            ' EXIT SUB UNDER CERTAIN USER/DATA CONDITIONS
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Exit Sub  'ONLY CONTINUE IF _permission = PermissionType.Enabled
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            ' SAVE FORM DETAILS
            Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()

            ' PROCESS SAVE RESPONSES
            If saveResult And doCancel Then

                ' Close-on-save ends the dialog with OK. Otherwise, unless reset-on-save is set,
                ' the screen reloads with the saved TaxReturnID, so a newly added return comes
                ' back in Edit state.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                    _cfg.Refresh()
                End If

            End If
            ' Reset-on-save reinitialises without passing the ID. This block runs even when
            ' close-on-save has already set DialogResult.
            If saveResult And doCancel AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End With
    End Sub


    ''' <summary>
    ''' Sets the Cancel result before closing so the caller sees it. Unsaved changes are not
    ''' checked.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub


#End Region

End Class
End Namespace
