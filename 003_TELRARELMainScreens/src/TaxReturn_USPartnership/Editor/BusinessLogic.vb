' Runs the US partnership editor dialog: it reacts to keys and combo-box changes, works out which
' controls may be edited, and drives save and cancel. Each combo handler marks the shared
' DataBinder dirty and then calls Main_RefreshControlPermissions, which sets the Save button's
' modal permission and the Cancel caption. The Yes/No handler also calls RefreshState.
' RefreshState takes a State snapshot from GetState, resets each control's state permission, makes
' controls read-only for the flags that are true, and then applies the result. Exceptions are
' recorded on the Configuration's abort-and-close state, and a set flag ends in
' MainForm.ScreenCriticalError.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Cells
Imports Security = RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USPartnership.Editor

    ''' <summary>
    ''' Everything this class reads or changes goes through the Configuration passed to its
    ''' constructor, and that Configuration creates and exposes this instance.
    ''' </summary>
    Public Class BusinessLogic


        ''' <summary>
        ''' Shared hub for Fields, DataBinder, the dialog form and the abort state; it is set once
        ''' in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Holds the snapshot from the last RefreshState call and stays Nothing until RefreshState
        ''' first runs.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through tab stops, and F11 and F12 only
        ''' highlight Cancel and Save. Alt+S and Alt+C run the button's action, but only while that
        ''' button's current permission is Edit, so a restricted button cannot be triggered from the
        ''' keyboard.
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
                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.MainSaveButton.Select()
                            ' The BusinessLogic property returns this same instance; sender and
                            ' args are passed as Nothing because neither handler reads them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch s As ScreenDataException
                ' Screen data errors carry their own parameter text and user message; any other
                ' exception is recorded with the default details.
                _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch, so a recorded abort always reaches the critical-error
                ' screen.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Changing the K1 availability only marks the data dirty and refreshes Save and Cancel;
        ''' GetState does not read this combo, so RefreshState is not needed here.
        ''' </summary>
        Public Sub USPartnershipScheduleK1AvailabilityTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initial)
                End With

            Catch s As ScreenDataException
                _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Whichever branch runs, the K1 availability combo is set to a null Integer?, so any
        ''' change to the Yes/No answer, including clearing it, makes the user choose availability
        ''' again. RefreshState then decides from the new answer whether the K1 combo is editable.
        ''' </summary>
        Public Sub USPartnershipYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .USPartnershipYNAnswerIDComboBox.SelectedValue Is Nothing Then
                        .USPartnershipScheduleK1AvailabilityTypeIDComboBox.SelectedValue = CType(Nothing, Integer?)
                    End If
                    If .USPartnershipYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                        .USPartnershipScheduleK1AvailabilityTypeIDComboBox.SelectedValue = CType(Nothing, Integer?)
                    End If
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initial)
                    RefreshState()
                End With

            Catch s As ScreenDataException
                _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Save gets a modal permission of Edit only while the DataBinder is dirty and AccessDenied
        ''' otherwise. Cancel stays Edit in both cases, so the dialog can always be closed.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields
                Static lastIsDirty As Boolean
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isSaveAllowed As Boolean = True

                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty
                End If

                ' Example: right after load IsDirty is False, so Save is AccessDenied; one combo
                ' change sets it True and Save becomes Edit. This modal permission is separate
                ' from the state permission that RefreshState sets.
                If isDirty AndAlso isSaveAllowed Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
                End If

                If Not isDirty Then
                    ' When clean, the button goes back to its default caption; when dirty,
                    ' "&Cancel" is shown with C as the mnemonic.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit

            End With
        End Sub

        ''' <summary>
        ''' The State is built positionally from the current field values, with ExactMatch comparing
        ''' against True or 1. In the "answer is not Yes" flag, OrElse makes the flag True when
        ''' nothing is selected and stops SelectedDataRow from being read in that case. Example: the
        ''' answer No has ISYES False, so the flag is True and the K1 combo becomes read-only.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                    .TaxReturnID Is Nothing,
                    .TaxReturnID IsNot Nothing,
                    GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                    GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
                    .USPartnershipYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.USPartnershipYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True),
                    GeneralHelpers.ExactMatch(.VersionNo, 1)
                )
            End With
        End Function

        ''' <summary>
        ''' Order matters here. Every state permission is reset first, so a flag that has cleared
        ''' since the last refresh no longer restricts its control. Then ReadOnly is set for each
        ''' true flag, and only then is anything applied. The K1 combo is restricted by four flags,
        ''' while the Yes/No combo and Save are restricted by two each; several true flags give the
        ''' same ReadOnly result.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Stored so that CurrentState reports the rules last applied.
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.ResetState()
                    .USPartnershipYNAnswerIDComboBox.ControlPermissions.ResetState()

                    If _currentState.IsNotValidNationality Then
                        .USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If
                    If _currentState.USPartnershipYNAnswerID_IsNotYes Then
                        .USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If
                    If _currentState.VersionNoEquals1 Then
                        .USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If
                    If _currentState.IsNotValidNationality Then
                        .USPartnershipYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .USPartnershipYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If
                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If
                    ' Applying after all flags are set means each control is updated once, with
                    ' its final permission.
                    .USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .USPartnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch s As ScreenDataException
                _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Acts only while Save has Edit permission, and Main_PreSave must return True before
        ''' Main_Save runs. After a successful save, IsCloseOnSave sets the dialog result to OK. If
        ''' IsCloseOnSave is False and IsResetOnSave is False, the screen instead reloads the same
        ''' record.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
            Dim isAfterSaveReturn As Boolean = True     ' Business Logic Attribute - Background Code Section(Reserved) - Use AutoSave to set to False

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                    If _cfg.DataBinder.Main_PreSave() Then
                        Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()

                        If isSaved And isAfterSaveReturn Then

                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK

                            ElseIf _cfg.IsResetOnSave = False Then
                                ' Clearing IsInitialised makes Configuration.Refresh reload every
                                ' control from the data.
                                _cfg.IsInitialised = False
                                ' Copies TaxReturnID back into the spawn parameters so the refresh
                                ' reloads this record.
                                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID ' do to preserve taxreturnid spawnparameters
                                _cfg.Refresh()
                            End If

                        End If

                        ' This refresh needs IsResetOnSave True, so it never runs together with
                        ' the refresh above. It can run after the close branch when both flags are
                        ' set.
                        If isSaved And isAfterSaveReturn Then
                            If _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Closes with Cancel without checking for dirty data or permission; only the Alt+C path in
        ''' KeyDown checks permission first.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class

End Namespace
