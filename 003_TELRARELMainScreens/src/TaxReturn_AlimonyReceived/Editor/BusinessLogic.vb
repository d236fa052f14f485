' Runs an editor screen for alimony received on a tax return. It handles the yes/no answer combo,
' keyboard shortcuts, grid buttons and the Save and Cancel buttons, and turns the screen's field
' values into a State that decides which controls are disabled or hidden. All methods work through
' the shared Configuration _cfg, which holds the Fields, the DataBinder, the dialog form and the
' abort flag. Changing the answer marks the binder dirty, then Main_RefreshControlPermissions
' applies dirty-based permissions before RefreshState applies state-based ones. Closing a child
' alimony dialog and a successful save both normally end in _cfg.Refresh, which rebuilds the
' screen.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_AlimonyReceived.Editor

    Public Class BusinessLogic

#Region "Declarations"

        ''' <summary>
        ''' Screen configuration given at construction and used by every method here for fields,
        ''' data binding, the dialog form and the abort state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Last State computed by RefreshState. It stays Nothing until RefreshState first runs, and
        ''' RefreshState_Grid builds its own State without updating this field.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Buttons"

        Public Sub MAIN_ADDTAXALIMONY_RECEIVEDBUTTON_Click(sender As Object, e As EventArgs)
            Dim screenFields As Fields = _cfg.Fields
            Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxAlimony_Received.Editor.Configuration), New TELRAREL.Main.Screens.TaxAlimony_Received.Editor.SpawnParameters With {
                .TaxReturnID = _cfg.Fields.TaxReturnID
            })

            ' When this screen has unsaved changes, the refresh is skipped so it cannot discard
            ' pending edits. Otherwise it refreshes unless the child dialog was cancelled, and it
            ' still refreshes after a cancel if the dialog reports row-version validation.
            If _cfg.DataBinder.IsDirty = False Then
                If (result.Result <> Windows.Forms.DialogResult.Cancel) OrElse (result.HasRowVersionValidation = True) Then
                    _cfg.Refresh()
                End If
            End If
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward from the active control. F11 and F12 only
        ''' highlight Cancel and Save, while Alt+C and Alt+S actually run those handlers, and only
        ''' when the button is currently Editable. Each branch exits at once, so at most one
        ''' shortcut acts per key press.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If (e.KeyCode = Keys.F7) Then
                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)
                        Exit Sub

                    ElseIf (e.KeyCode = Keys.F8) Then
                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)
                        Exit Sub

                    ' Main Toolbar
                    ElseIf (e.KeyCode = Keys.F12) Then
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub

                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) Then
                            CType(.Fields.MainSaveButton, Control).Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub

                    ' Main Toolbar
                    ElseIf (e.KeyCode = Keys.F11) Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub

                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) Then
                            CType(.Fields.MainCancelButton, Control).Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes along its own message, parameter text and user
                ' message. Any other exception is recorded with only the exception object.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "KeyDown")
            Finally
                ' Finally also runs on the Exit Sub paths above, but the critical-error handling
                ' starts only after the abort flag has been set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


#End Region

#Region "Grids"

        ''' <summary>
        ''' Initialises the grid on first use and applies its state permissions. It reloads the grid
        ''' data only when the screen is not yet initialised, the grid is dirty, or Grid_DATA
        ''' reports invalid data, and each reload also makes the grid editable from the dependency
        ''' side.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            _cfg.BusinessLogic.RefreshState_Grid()
            If (Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid()) Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            End If
        End Sub

        ''' <summary>
        ''' Computes a fresh State and clears the grid's state permission first, so a Hidden setting
        ''' from an earlier call does not remain after HasNoTaxAlimony_Received turns false.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    Dim gridState As State = Me.GetState

                    .Grid.ControlPermissions.ResetState()

                    If gridState.HasNoTaxAlimony_Received Then
                        .Grid.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "RefreshState_Grid")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "RefreshState_Grid")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Dispatches grid buttons by name, and only the edit button is handled. It opens the child
        ''' editor keyed by the row's TaxAlimonyID and does nothing for a row without an ID. The
        ''' refresh rule matches the add button but has no dirty check.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim screenFields As Fields = _cfg.Fields

            Select Case buttonName

                Case "GRID_EDITTAXALIMONY_RECEIVEDBUTTON"
                    If row.Value(Fields.Grid_Columns.TaxAlimonyID) IsNot Nothing Then
                        Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxAlimony_Received.Editor.Configuration), New TELRAREL.Main.Screens.TaxAlimony_Received.Editor.SpawnParameters With {
                            .TaxAlimonyID = row.Value(Fields.Grid_Columns.TaxAlimonyID)
                        })

                        If (result.Result <> Windows.Forms.DialogResult.Cancel) OrElse (result.HasRowVersionValidation = True) Then
                            _cfg.Refresh()
                        End If
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' A double-click acts as the edit button when that column's button is Editable. It also
        ''' acts when the button is Disabled, provided the button is neither a data action nor
        ''' marked modal.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim screenFields As Fields = _cfg.Fields

            If (Fields.Grid_Columns.EditTaxAlimony_ReceivedButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) OrElse (Fields.Grid_Columns.EditTaxAlimony_ReceivedButton.ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso Not Fields.Grid_Columns.EditTaxAlimony_ReceivedButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxAlimony_ReceivedButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_EDITTAXALIMONY_RECEIVEDBUTTON", row)
            End If
        End Sub


#End Region

#Region "Events"

        ''' <summary>
        ''' Any change of the answer marks the screen dirty before permissions are recomputed, so
        ''' the dirty branch in Main_RefreshControlPermissions runs. RefreshState then applies the
        ''' state rules, such as hiding the add button unless the answer is yes.
        ''' </summary>
        Public Sub AlimonyReceivedYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim screenFields As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Control)
                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "AlimonyReceivedYNAnswerIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "AlimonyReceivedYNAnswerIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Sets the modal, dirty-based permissions. The Static _IsDirty keeps its value between
        ''' calls on this instance and starts False, so the first call on a clean screen skips the
        ''' block. Example: when dirty changes from False to True, the combo and the grid edit
        ''' button become Disabled and the add button Hidden; later calls while the screen stays
        ''' dirty skip the block.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal interactionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            Static _IsDirty As Boolean
            With _cfg.Fields

                ' Determine permission types based on whether screen is dirty
                Dim DirtyPermissionType, DirtyPermissionTypeButton As PermissionType

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' isValid is never changed here, so Save visibility below depends only on the
                ' dirty state.
                Dim isValid As Boolean = True


                ' Use static to keep track of the previous type so we don't bother locking & unlocking readonly controls unless the dirty state actually changes
                If (isDirty <> _IsDirty) Then
                    _IsDirty = isDirty

                    If (isDirty = True) Then
                        DirtyPermissionType = PermissionType.Disabled
                        DirtyPermissionTypeButton = PermissionType.Hidden
                    Else
                        DirtyPermissionType = PermissionType.Editable
                        DirtyPermissionTypeButton = PermissionType.Editable
                    End If

                    'INPUT CONTROLS
                    If (interactionType = UserInteractionType.ModalControl) Then
                        .AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = DirtyPermissionType
                    ElseIf (interactionType <> UserInteractionType.Control) Then
                        If (interactionType = UserInteractionType.ParentModalDependencies) Then
                            .AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = DirtyPermissionType
                        End If
                    End If

                    'SCREEN BUTTONS
                    .Main_AddTaxAlimony_ReceivedButton.ControlPermissions.ModalPermissionType = DirtyPermissionTypeButton

                    ' The grid's edit button is disabled rather than hidden while dirty, and the
                    ' grid applies this through ApplyPermissionType at the end.
                    Fields.Grid_Columns.EditTaxAlimony_ReceivedButton.ControlPermissions.ModalPermissionType = DirtyPermissionType

                End If


                ' By default, hide or enable the Save Button based on the Dirty state
                If (isDirty AndAlso isValid) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Change caption of Cancel Button
                If (Not isDirty) Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Enable Cancel Button
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

                'GRIDS
                .Grid.ApplyPermissionType()

            End With
        End Sub

#End Region

#Region "State"

        ''' <summary>
        ''' Builds a State from the current fields, passing arguments in this order: tax return ID
        ''' missing, answer not yes, tax return ID present, no alimony received records, invalid
        ''' nationality, final status. With no selection, OrElse yields true without reading
        ''' SelectedDataRow.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State _
                (
                    .TaxReturnID Is Nothing,
                    .AlimonyReceivedYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not ExactMatch(.AlimonyReceivedYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
                    .TaxReturnID IsNot Nothing,
                    ExactMatch(.HasTaxAlimony_Received, False),
                    ExactMatch(.IsNotValidNationality, True),
                    ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' Stores the new state and resets each affected control's state permission before applying
        ''' rules. This reset matters because the rules only set a permission and never clear it, so
        ''' without it a disable would persist after its condition cleared. An invalid nationality
        ''' or a final return disables the combo and Save and hides the add button, and the add
        ''' button is also hidden unless the answer is yes. The permissions are applied last.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = Me.GetState

                    .MainSaveButton.ControlPermissions.ResetState()
                    .AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxAlimony_ReceivedButton.ControlPermissions.ResetState()

                    ' Not a valid Nationality
                    If (_currentState.IsNotValidNationality) Then .AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    ' Return is Final or Submitted
                    If (_currentState.TaxReturnStatusID_IsFinal) Then .AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled


                    ' Not a valid Nationality
                    If (_currentState.IsNotValidNationality) Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    ' Return is Final or Submitted
                    If (_currentState.TaxReturnStatusID_IsFinal) Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    If (_currentState.AlimonyRecivedYNAnswerID_IsNotYes) Then .Main_AddTaxAlimony_ReceivedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    ' Not a valid Nationality
                    If (_currentState.IsNotValidNationality) Then .Main_AddTaxAlimony_ReceivedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    ' Return is Final or Submitted
                    If (_currentState.TaxReturnStatusID_IsFinal) Then .Main_AddTaxAlimony_ReceivedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden


                    .AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxAlimony_ReceivedButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Saving"

        ''' <summary>
        ''' Runs only while Save is Editable. The DataBinder pre-save goes first, then the custom
        ''' pre-save hook, where a failure shows its message if it has one and an exception is
        ''' logged and shown; either case stops the save. Main_Save runs after that.
        ''' isReversableSave stays True, so the save result alone decides what follows.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim isReversableSave As Boolean = True
            Dim screenFields As Fields = _cfg.Fields

            If (screenFields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) Then
                If (_cfg.DataBinder.Main_PreSave() = False) Then
                    Exit Sub
                End If

                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyReceived\TaxReturn_AlimonyReceived.Editor\BusinessLogic.vb", "MainSaveButton_Click")
                    MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                    Exit Sub
                End Try

                Dim result As Boolean = _cfg.DataBinder.Main_Save()

                ' After a successful save, close-on-save only sets the OK dialog result. Without
                ' it, and without reset-on-save, the screen is reinitialised with the current
                ' TaxReturnID put back into the spawn parameters and then refreshed. Example: if
                ' both close-on-save and reset-on-save are set, the dialog gets OK and the block
                ' below still reinitialises and refreshes.
                If (result And isReversableSave) Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        If _cfg.IsResetOnSave = False Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = screenFields.TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If
                End If

                If (result And isReversableSave) Then
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End If
        End Sub
#End Region

#Region "Cancel Button"

        ''' <summary>
        ''' Sets Cancel as the dialog result before closing, so the code that opened the dialog sees
        ''' Cancel. The dialog closes whether or not there are unsaved changes.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            Dim screenFields As Fields = _cfg.Fields

            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End Sub

#End Region

    End Class

End Namespace
