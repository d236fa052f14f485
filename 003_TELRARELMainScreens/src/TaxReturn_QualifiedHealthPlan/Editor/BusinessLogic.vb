' Handles the Qualified Health Plan editor's shortcut keys, combo box changes, control permissions
' and Save/Cancel actions, reaching fields, the data binder and the dialog through the shared
' Configuration in _cfg. A change in either combo box marks the data binder dirty and recomputes
' Save and Cancel permissions. A change in the plan answer also clears the advance-payment answer
' and calls RefreshState, which captures field values in a State and downgrades controls to Read.
' KeyDown, the combo box handlers and RefreshState record exceptions with SetAbortAndClose and
' report a critical screen error in Finally. Saving runs PreSave and then Save, and afterwards
' either closes the dialog or re-initialises and refreshes the screen.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports Telerik.WinControls.UI

Namespace TaxReturn_QualifiedHealthPlan.Editor
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds the State from the most recent RefreshState call and is Nothing until RefreshState
    ''' first runs.
    ''' </summary>
    Private _currentState As State


    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property


    Public Sub New(config As Configuration)

        _cfg = config

    End Sub


    ''' <summary>
    ''' F7 and F8 move focus backward and forward, and F12 and F11 highlight Save and Cancel. Alt+S
    ''' and Alt+C run the matching click handler only while that button has Write permission. Each
    ''' matched key returns at once, and any other key passes through with no effect.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try

            With _cfg

                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Return
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Return
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Return
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        .Fields.MainSaveButton.Select()
                        ' The sender and arguments are passed as Nothing because the click handler
                        ' does not read them, and it checks Save's permission again itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Return
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Return
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If
            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Finally runs whether or not an exception was caught, so an abort flag set on _cfg
            ' always reaches the critical-error handler.
            If _cfg.IsAbortAndClose Then
                TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    Public Sub QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                ' RefreshState is not called here because GetState does not read the
                ' advance-payment answer.
                Main_RefreshControlPermissions(UserInteractionType.ControlValueChanged, Nothing)

            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    Public Sub QualifiedHealthPlanYNAnswerIDComboBox_SelectedValueChanged(sender As Object,
                          e As EventArgs)

        Try

            With _cfg.Fields

                ' Both branches clear the advance-payment answer, so any change to the plan
                ' answer, whether set or cleared, resets it.
                If .QualifiedHealthPlanYNAnswerIDComboBox.SelectedValue Is Nothing Then

                    .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.SelectedValue = Nothing

                End If

                If .QualifiedHealthPlanYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.SelectedValue = Nothing
                End If


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ControlValueChanged)

                ' The new plan answer feeds the State, and an empty or No answer locks the
                ' advance-payment box to Read.
                RefreshState()

            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then
                TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Save gets Write only while the data binder is dirty, because doDynamicSave is always True.
    ''' Cancel always gets Write and shows "&amp;Cancel" only while dirty, otherwise its default
    ''' caption.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim doDynamicSave As Boolean = True
            Static lastIsDirty As Boolean

            If isDirty <> lastIsDirty Then
                lastIsDirty = isDirty
            End If

            If isDirty AndAlso doDynamicSave Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
            End If

            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                ' The ampersand makes C the access key in the caption.
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write

        End With

    End Sub

    Protected Function GetState() As State

        With _cfg.Fields

            'Note: condition naming convention = <intention>Condition

            Dim isSaveCondition = Not .TaxReturnID.HasValue
            Dim isEditCondition = .TaxReturnID.HasValue
            Dim isNotValidNationalityCondition = .IsNotValidNationality.ExactMatch(True)

            ' The condition is True when no plan answer is selected or the selected row's IsNo
            ' column is True. OrElse stops the evaluation before SelectedDataRow is read when
            ' nothing is selected, so a Yes row gives False.
            Dim maxSchedule_IsNoProviderCondition = (Not .QualifiedHealthPlanYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                    .QualifiedHealthPlanYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.IsNo).ExactMatch(True))
            Dim taxReturnStatusID_IsFinalCondition = .TaxReturnStatusID_IsFinal.ExactMatch(True)

            ' The arguments are positional and must keep the order of the State constructor's
            ' parameters.
            Return New State(isSaveCondition,
                         isEditCondition,
                         isNotValidNationalityCondition,
                         maxSchedule_IsNoProviderCondition,
                         taxReturnStatusID_IsFinalCondition)

        End With

    End Function


    ''' <summary>
    ''' Every control is first reset so that earlier Read downgrades do not persist. Each true
    ''' condition can only set Read, so several true conditions give the same result as one. For
    ''' example, a No plan answer with a valid nationality and a non-final status makes only the
    ''' advance-payment box Read. The permissions are applied at the end.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.ControlPermissions.ResetState()

                .QualifiedHealthPlanYNAnswerIDComboBox.ControlPermissions.ResetState()


                If _currentState.IsNotValidNationality Then
                    .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If
                If _currentState.QualifiedHealthPlanYNAnswerID_IsNo Then
                    .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If
                If _currentState.IsNotValidNationality Then
                    .QualifiedHealthPlanYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .QualifiedHealthPlanYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                End If
                If _currentState.IsNotValidNationality Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read
                End If
                .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .QualifiedHealthPlanYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()


            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then
                TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' The method returns early unless Save has Write permission and Main_PreSave succeeds. Because
    ''' isBreak is always True, the outcome depends only on Main_Save, and a failed save leaves the
    ''' screen unchanged.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim isBreak = True

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Write Then Return

            If Not _cfg.DataBinder.Main_PreSave() Then Return

            Dim main As Boolean = _cfg.DataBinder.Main_Save()

            If main And isBreak Then

                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then
                        ' Clearing IsInitialised makes Configuration.Refresh rebind the controls
                        ' through RefreshControls, reloading the TaxReturnID stored in
                        ' SpawnParameters.
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                        _cfg.Refresh()
                    End If
                End If

            End If

            ' This branch runs independently of the IsCloseOnSave branch, so a successful save
            ' with reset enabled always re-initialises and refreshes.
            If main And isBreak AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End With

    End Sub


    ''' <summary>
    ''' The method closes with a Cancel result without checking the dirty flag, so unsaved edits are
    ''' discarded.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()

        End With

    End Sub


End Class
End Namespace
