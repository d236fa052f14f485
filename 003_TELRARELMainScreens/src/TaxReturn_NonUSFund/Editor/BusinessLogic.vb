' Drives the editor for a tax return's non-US fund answer: it reacts to keys and edits, and
' decides which controls are editable. Every edit marks the DataBinder dirty and calls
' Main_RefreshControlPermissions, which enables Save only while there are unsaved changes.
' RefreshState takes a State snapshot from the Fields and locks the notes box, answer combo box
' and Save button from it. Configuration owns this object and runs the permission refresh and then
' RefreshState on each Refresh. Saving and cancelling end by closing the dialog or refreshing the
' screen through Configuration.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.FilterGrids
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_NonUSFund.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared with the screen's Fields, DataBinder and dialog, which all hang off this
        ''' Configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced only by RefreshState, so CurrentState is the snapshot from the latest refresh.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#Region "Interface Methods. Screen, Data and RowData"

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The F-keys are checked first, so only S or C with Alt pressed reaches the save or cancel
        ''' branches; F7 moves focus backward and F8 forward through tab stops, with wrap-around.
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
                        ' Alt+S saves only when Save is currently editable, which by
                        ' Main_RefreshControlPermissions means the data is dirty; the button is
                        ' selected first so focus leaves the field being edited.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message through to the
                ' abort; any other exception aborts with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs even when no exception occurred, so an abort flag set elsewhere during the
                ' handler still raises the critical error.
                If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub NonUSFundNotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    ' Refreshes only the dirty-driven permissions, so the first keystroke enables
                    ' Save; field locks are left as they are.
                    Main_RefreshControlPermissions(UserInteractionType.Manual)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub NonUSFundYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    ' The notes value is cleared on every change of answer, whether or not a value
                    ' is now selected.
                    If Not .NonUSFundYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .NonUSFundNotesTextBox.Value = Nothing
                    End If
                    If .NonUSFundYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .NonUSFundNotesTextBox.Value = Nothing
                    End If
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Manual)
                    ' RefreshState must follow here because the notes box's lock depends on the
                    ' answer just chosen.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Protected Screen Methods"

        Private LastIsReadOnly As Boolean
        ''' <summary>
        ''' Sets the modal permission layer from the dirty flag only, separately from the
        ''' StatePermissionType layer that RefreshState sets.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields

                Dim isReadWrite = _cfg.DataBinder.IsDirty
                Dim hasRecords As Boolean = True

                If isReadWrite <> LastIsReadOnly Then
                    LastIsReadOnly = isReadWrite
                End If

                If isReadWrite AndAlso hasRecords Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If
                If Not isReadWrite Then
                    .MainCancelButton.ResetCaption()
                Else
                    ' While dirty the cancel button gets an explicit caption; otherwise its
                    ' default caption is restored.
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel stays editable in both cases, so the dialog can always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

            End With

        End Sub

        ''' <summary>
        ''' Arguments are positional, so their order must match State's constructor. For example,
        ''' VersionNo 2 makes GreaterThan(2, 1) true, and RefreshState then makes every edit control
        ''' read-only.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields

                ' The third flag is true when no answer is selected or the selected row's ISYES
                ' field does not match True, so the notes box is locked unless the answer is yes.
                Return New State _
                    (
                        Not .TaxReturnID.HasValue,
                        .TaxReturnID.HasValue,
                        Not .NonUSFundYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.NonUSFundYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.YNAnswer.Fields.ISYES), True), _
                        GeneralHelpers.ExactMatch(.IsNotValidNationality, True), _
                        GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True), _
                        GeneralHelpers.GreaterThan(.VersionNo, 1) _
                    )
            End With
        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields

                    _currentState = GetState()

                    ' Each control's state permission is reset before the checks below, so a lock
                    ' from an earlier state does not linger.
                    .MainSaveButton.ControlPermissions.ResetState()

                    .NonUSFundNotesTextBox.ControlPermissions.ResetState()
                    .NonUSFundYNAnswerIDComboBox.ControlPermissions.ResetState()

                    ' Each check can only lower a control to ReadOnly, so the conditions combine
                    ' as OR: any one of them locks the control.
                    If _currentState.FundYNAnswerID_IsNotYes Then .NonUSFundNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotValidNationality Then .NonUSFundNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .NonUSFundNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.VersionNo_GreaterThan1 Then .NonUSFundNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' The combo box ignores the answer flag, so the user can still switch to yes
                    ' and unlock the notes box.
                    If _currentState.IsNotValidNationality Then .NonUSFundYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .NonUSFundYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.VersionNo_GreaterThan1 Then .NonUSFundYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.VersionNo_GreaterThan1 Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' Nothing changes on screen until ApplyPermissionType runs, so it must come
                    ' after all the checks.
                    .NonUSFundNotesTextBox.ControlPermissions.ApplyPermissionType()
                    .NonUSFundYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Form Control Methods"

        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
            Dim IsSaveDataSuccess As Boolean = True
            With _cfg.Fields

                ' Save proceeds only if the button is editable and Main_PreSave returns True.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso _cfg.DataBinder.Main_PreSave() Then

                    ' Main Methods which couples with the CacheItemisDirty to do the relevant action, and where FALSE returned handles the AbortAndClose 
                    Dim IsSaveDataResult As Boolean = _cfg.DataBinder.Main_Save()

                    If IsSaveDataResult And IsSaveDataSuccess Then
                        ' IsCloseOnSave defaults to True in Configuration, so by default a
                        ' successful save closes the dialog with OK.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                            ' controlled closure, as other BL override to reject closure (duplicate transactions) 
                        ElseIf Not _cfg.IsResetOnSave Then
                            ' Clearing IsInitialised makes Configuration.Refresh reload the
                            ' controls. The saved TaxReturnID is first copied into the spawn
                            ' parameters so the reload shows the new record.
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If

                    ' The reset path also reloads the controls but keeps the spawn parameters as
                    ' they are.
                    If IsSaveDataResult And IsSaveDataSuccess AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If
            End With
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                ' Setting the result before Close lets the caller tell a cancel apart from the OK
                ' set by a save.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

#End Region

    End Class

End Namespace
