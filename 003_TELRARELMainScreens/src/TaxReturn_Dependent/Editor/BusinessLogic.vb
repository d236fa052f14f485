' Runs the tax-return dependents editor screen. It reacts to shortcut keys, combo box changes,
' grid clicks and the add, save and cancel buttons, and reaches every control, data binder and
' dialog through the shared configuration object. Control permissions are rebuilt in two layers.
' RefreshState and RefreshState_Grid take a State snapshot from field values and set state
' permissions, while Main_RefreshControlPermissions sets modal permissions from the binder's dirty
' flag. Dependent editor dialogs are opened through the main form, and this screen refreshes
' afterwards unless the dialog was cancelled without a row-version check. Several handlers catch
' exceptions and pass them to SetAbortAndClose, after which the main form reports a critical
' screen error.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Spawning
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_Dependent.Editor

    ''' <summary>
    ''' Holds no screen data of its own apart from the last State snapshot; all reads and writes go
    ''' through _cfg.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot stored by RefreshState. It stays Nothing until RefreshState first runs,
        ''' and RefreshState_Grid never updates it.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Opens the dependent editor for the current return and refreshes this screen when the
        ''' dialog reports a change.
        ''' </summary>
        Public Sub MAIN_ADDTAXDEPENDENTBUTTON_Click(sender As Object, e As EventArgs)
            'Compose spawn parameters
            With _cfg.Fields
                ' Only TaxReturnID is passed, unlike the grid edit path, which passes the
                ' TaxDependentID of an existing row.
                Dim spawnParams As New Screens.TaxDependent.Editor.SpawnParameters() With {.TaxReturnID = _cfg.Fields.TaxReturnID}

                ' The returned ScreenResult tells whether the child dialog was cancelled and
                ' whether it reported row-version validation.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.TaxDependent.Editor.Configuration), spawnParams)

                ' The refresh runs only while this screen has no pending changes. Example: OK on a
                ' clean screen refreshes, and Cancel without row-version validation does nothing;
                ' with unsaved edits neither case refreshes.
                If Not _cfg.DataBinder.IsDirty Then
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Maps function keys and Alt shortcuts onto focus moves and the save and cancel buttons.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' F7 and F8 both move focus from the active control and differ only in the
                    ' Boolean passed to SelectNextControl.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        ' F12 and F11 only highlight the save and cancel buttons; Alt+S and Alt+C
                        ' actually run them.
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt = True And e.KeyCode = Keys.S Then
                        ' The Enabled check stops the shortcut from saving while the save button
                        ' is hidden or read-only. MainSaveButton_Click repeats the same check
                        ' itself.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Called with Nothing for sender and args, so the custom pre-save hook
                            ' receives Nothing for both.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                        ' Cancel is only triggered when its button is Enabled, mirroring the Alt+S
                        ' rule.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If
                End With

            Catch ex As ScreenDataException
                ' ScreenDataException carries extra parameter and user-facing text; other
                ' exceptions are recorded with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch and raises the critical-error path once the
                ' configuration has been flagged to abort.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region "Grid"

        ''' <summary>
        ''' Called when the main tab's grid needs refreshing. It sets up the grid once, recalculates
        ''' its state permissions and reloads its rows when needed.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            ' Only initialise the grid on the first call
            If _cfg.Fields.Grid.IsInitialised = False Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' Grid visibility and the edit button are recalculated from current field values
            ' before any data reload.
            _cfg.BusinessLogic.RefreshState_Grid()
            ' Rows are reloaded before the screen is initialised, when the grid has pending edits,
            ' or when Grid_DATA is not valid; otherwise the existing rows are kept.
            If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()

                With _cfg
                    ' After a reload the grid's dependency permission is set to Enabled.
                    .Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                End With
            End If
        End Sub

        ''' <summary>
        ''' Sets the grid and its edit button column from a fresh State.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    ' Uses a local State and leaves _currentState alone, so CurrentState can
                    ' differ from the values used here.
                    Dim Grid_State As State = GetState()
                    ' Resetting first clears Hidden flags left by an earlier call. Without it, a
                    ' grid hidden once would stay hidden after dependents exist.
                    .Grid.ControlPermissions.ResetState()
                    Fields.Grid_Columns.EditTaxDependentButton.ControlPermissions.ResetState()

                    ' With no tax dependent the whole grid is hidden.
                    If Grid_State.HasNoTaxDependent Then
                        .Grid.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    ' When the dependent answer is not Yes, the edit button column is hidden even
                    ' if rows are shown.
                    If Grid_State.DependentYNAnswerID_IsNotYes Then
                        Fields.Grid_Columns.EditTaxDependentButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    ' Only the edit button's permissions are applied in this method; the grid's
                    ' are not.
                    Fields.Grid_Columns.EditTaxDependentButton.ControlPermissions.ApplyPermissionType()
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
        ''' This sub routine handles the grid's On ButtonClick evnet. It processes the user input to the screen when they click on buttons in the grid.
        ''' </summary>
        ''' <param name="buttonName"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields
                ' Button names other than the edit button fall through with no action.
                Select Case buttonName
                    'Depending on name of the button clicked the launch of caling rspective script
                    Case "GRID_EDITTAXDEPENDENTBUTTON"

                        ' Rows without a TaxDependentID are ignored, so no editor is opened for
                        ' them.
                        If row.Value(Fields.Grid_Columns.TaxDependentID) IsNot Nothing Then

                            ' Passes the row's dependent ID, not the return ID, to the same editor
                            ' screen used by the add button.
                            Dim spawnParams As New Screens.TaxDependent.Editor.SpawnParameters() With {.TaxDependentID = row.Value(Fields.Grid_Columns.TaxDependentID)}

                            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.TaxDependent.Editor.Configuration), spawnParams)
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                ' While this screen is dirty only the grid rows are reloaded and
                                ' the other fields keep their values; when clean the whole screen
                                ' is refreshed.
                                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
                            End If
                        End If
                End Select

            End With
        End Sub

        ''' <summary>
        ''' Lets a double-click act like pressing the row's edit button when that button's
        ''' permissions allow it.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                ' Enabled always opens the editor. ReadOnly opens it only when the button is
                ' neither a data action nor modal-restricted; Hidden never does.
                If Fields.Grid_Columns.EditTaxDependentButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse
                    (Fields.Grid_Columns.EditTaxDependentButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso
                    Not Fields.Grid_Columns.EditTaxDependentButton.IsDataAction AndAlso
                    Not Fields.Grid_Columns.EditTaxDependentButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITTAXDEPENDENTBUTTON", row)
                End If
            End With
        End Sub
#End Region

#Region "Main_Control Events"
        ''' <summary>
        ''' A change of the dependent answer clears both follow-up answers, marks the screen dirty
        ''' and recalculates modal and state permissions.
        ''' </summary>
        Public Sub DependentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'this code Select and clear the combo box according to the choosen option in the current combo box
                    If .DependentYNAnswerIDComboBox.SelectedValue Is Nothing Then .HOHContributionYNAnswerIDComboBox.SelectedValue = Nothing
                    ' Together with the line above, this clears the HOH answer whatever the new
                    ' dependent answer is. The next two lines do the same for the spouse answer,
                    ' so both follow-up answers must be given again after any change.
                    If .DependentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .HOHContributionYNAnswerIDComboBox.SelectedValue = Nothing
                    If .DependentYNAnswerIDComboBox.SelectedValue Is Nothing Then .SpouseDependentYNAnswerIDComboBox.SelectedValue = Nothing
                    If .DependentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .SpouseDependentYNAnswerIDComboBox.SelectedValue = Nothing
                    ' The flag is set before permissions are recalculated, because
                    ' Main_RefreshControlPermissions reads the binder's dirty flag.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ComboBox)
                    ' Only this handler re-evaluates state, because GetState reads the dependent
                    ' answer but neither of the other two combos.
                    RefreshState()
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
        ''' Marks the screen dirty so the save button appears; state is not re-evaluated because
        ''' GetState does not read this combo.
        ''' </summary>
        Public Sub HOHContributionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ComboBox)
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
        ''' Same as the HOH handler: marks dirty and updates modal permissions only.
        ''' </summary>
        Public Sub SpouseDependentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ComboBox)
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
        ''' Sets modal permissions from the data binder's dirty flag. Combos, the add button and the
        ''' grid edit button change only when the flag flips; save, cancel and the grid are updated
        ''' on every call.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields
                ' A Static local in an instance method keeps its value between calls on the same
                ' instance. It starts False, so the block below first runs when the binder turns
                ' dirty.
                Static isDirty_saved As Boolean
                Dim Main_Combo_Text_Tools_newPermissionType As Security.PermissionType
                Dim Main_AddTaxDependentButton_newPermissionType As Security.PermissionType
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Nothing changes this flag, so the save button follows isDirty alone.
                Dim isSaveAllowed As Boolean = True

                ' Modal permissions below are rewritten only when the dirty flag differs from the
                ' last call. Repeated calls with the same flag leave them as they are.
                If isDirty <> isDirty_saved Then
                    isDirty_saved = isDirty

                    If isDirty Then
                        Main_Combo_Text_Tools_newPermissionType = Security.PermissionType.ReadOnly
                        Main_AddTaxDependentButton_newPermissionType = Security.PermissionType.Hidden
                    Else
                        Main_Combo_Text_Tools_newPermissionType = Security.PermissionType.Enabled
                        Main_AddTaxDependentButton_newPermissionType = Security.PermissionType.Enabled
                    End If

                    ' On a combo change the three combos are left untouched, so the one being
                    ' edited stays usable. Text-changed and main-select interactions lock them
                    ' while dirty and unlock them when clean.
                    If userInteractionType = UserInteractionType.TextChanged Then
                        .DependentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = Main_Combo_Text_Tools_newPermissionType
                        .HOHContributionYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = Main_Combo_Text_Tools_newPermissionType
                        .SpouseDependentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = Main_Combo_Text_Tools_newPermissionType
                    ElseIf userInteractionType = UserInteractionType.ComboBox Then
                    ElseIf userInteractionType = UserInteractionType.Button_Main_Select Then
                        .DependentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = Main_Combo_Text_Tools_newPermissionType
                        .HOHContributionYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = Main_Combo_Text_Tools_newPermissionType
                        .SpouseDependentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = Main_Combo_Text_Tools_newPermissionType
                    End If
                    ' These follow the dirty flag for every interaction type: while dirty the add
                    ' button is hidden and the grid edit button is read-only.
                    .Main_AddTaxDependentButton.ControlPermissions.ModalPermissionType = Main_AddTaxDependentButton_newPermissionType
                    Fields.Grid_Columns.EditTaxDependentButton.ControlPermissions.ModalPermissionType = Main_Combo_Text_Tools_newPermissionType

                End If

                ' Example: after a combo change isDirty is True, so Save becomes Enabled and
                ' Cancel is captioned "&Cancel". Once clean, Save is Hidden and Cancel gets its
                ' default caption back.
                If isDirty AndAlso isSaveAllowed Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                End If

                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                .Grid.ApplyPermissionType()
            End With

        End Sub

#End Region

#Region "State Managemet"

        ''' <summary>
        ''' Builds a State snapshot from the current field values. The flags in it decide which
        ''' controls RefreshState and RefreshState_Grid lock or hide.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields
                ' Arguments are positional, so their order must match the State constructor. The
                ' dependent answer counts as not Yes when nothing is selected or when the selected
                ' row's ISYES flag does not match True; OrElse keeps SelectedDataRow from being
                ' read with no selection. The spouse flag needs both the Other nationality and the
                ' No green card conditions.
                Return New State(Not .TaxReturnID.HasValue,
                    Not (.DependentYNAnswerIDComboBox.SelectedValue.HasValue) OrElse Not ExactMatch(.DependentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
                                .TaxReturnID.HasValue,
                                ExactMatch(.HasTaxDependent, False),
                                ExactMatch(.InclSpouse_IsNotNo, True),
                                ExactMatch(.IsNotValidNationality, True),
                                 ExactMatch(.SpouseNationalityTypeID_IsOther, True) AndAlso
                                   ExactMatch(.SpouseGreenCardYNAnswerID_IsNo, True),
                                ExactMatch(.TaxReturnStatusID_IsFinal, True))

            End With
        End Function

        ''' <summary>
        ''' Recomputes the State and rebuilds state permissions for the three combos, the add button
        ''' and the save button.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Stored so that CurrentState reflects the latest evaluation.
                    _currentState = GetState()
                    ' All five controls are reset first, so a condition that has become false no
                    ' longer leaves its lock behind.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .DependentYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .HOHContributionYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .SpouseDependentYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxDependentButton.ControlPermissions.ResetState()

                    ' Every rule below only ever sets ReadOnly or Hidden, never back to Enabled.
                    ' The checks can therefore run in any order, and one true condition is enough
                    ' to lock a control.
                    If _currentState.IsNotValidNationality Then
                        .DependentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .DependentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    ' Example: dependent answer No, valid nationality, return not final gives
                    ' read-only HOH and spouse combos and a hidden add button, while the dependent
                    ' combo and save stay as reset.
                    If _currentState.DependentYNAnswerID_IsNotYes Then
                        .HOHContributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .HOHContributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .HOHContributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.DependentYNAnswerID_IsNotYes Then
                        .SpouseDependentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    ' The spouse combo has the most locking rules: not Yes, the InclSpouse flag,
                    ' invalid nationality, the spouse nationality and green card pair, and a final
                    ' return.
                    If _currentState.InclSpouse_IsNotNo Then
                        .SpouseDependentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .SpouseDependentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.SpouseNationalityTypeID_IsOther_SpouseGreenCardYNAnswerID_IsNo Then
                        .SpouseDependentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .SpouseDependentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    ' Save depends only on nationality and final status, not on the dependent
                    ' answer.
                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    If _currentState.DependentYNAnswerID_IsNotYes Then
                        .Main_AddTaxDependentButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    If _currentState.IsNotValidNationality Then
                        .Main_AddTaxDependentButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_AddTaxDependentButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    ' Permissions take effect only when applied, so every rule above must run
                    ' before these calls.
                    .DependentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .HOHContributionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .SpouseDependentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxDependentButton.ControlPermissions.ApplyPermissionType()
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
#End Region

#Region "Buttons"
        ''' <summary>
        ''' Saves through the data binder after the binder and custom pre-save checks pass, then
        ''' closes, reloads or resets the screen depending on the configuration flags.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim saveSuccessful As Boolean
            ' Starts True and nothing here changes it, so saveSuccessful alone decides the
            ' post-save steps.
            Dim isUserCheckValid As Boolean = True
            With _cfg.Fields
                ' AndAlso means Main_PreSave runs only when the save button is enabled. A False
                ' result from it ends the click with no message here.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso
                    _cfg.DataBinder.Main_PreSave() Then
                    'Run Custom PreSave method if present
                    Try
                        ' The custom hook can veto the save; its result is kept on the
                        ' configuration.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                        If _cfg.CustomMethodResult.Success = False Then
                            If _cfg.CustomMethodResult.HasMessage Then
                                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                            End If
                            ' Returning here skips Main_Save, so a vetoed save leaves the record
                            ' unsaved.
                            Exit Sub
                        End If
                    Catch ex As Exception
                        ' A failing hook is logged and reported, and the save is abandoned the
                        ' same way as a veto.
                        MainForm.LogCustomMethodException(ex)
                        MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                        Exit Sub
                    End Try
                    'Save the record
                    saveSuccessful = _cfg.DataBinder.Main_Save()

                    'User code here
                    If saveSuccessful And isUserCheckValid Then
                        ' With close-on-save the dialog result is set to OK and no refresh happens
                        ' in this block.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            ' Without reset-on-save the screen reloads the same return:
                            ' IsInitialised is cleared and TaxReturnID is copied into the spawn
                            ' parameters before Refresh.
                            If _cfg.IsResetOnSave = False Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                _cfg.Refresh()
                            End If
                        End If

                    End If

                    If saveSuccessful And isUserCheckValid Then
                        ' Reset-on-save also reinitialises and refreshes, but without copying
                        ' TaxReturnID into the spawn parameters.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' Used by the Cancel button and the Alt+C shortcut; it ends the dialog with a Cancel
        ''' result whether or not changes are pending.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Code for default Form close command (X) button & Cancel button
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                ' The result is set before Close, so the opener sees Cancel.
                _cfg.DialogForm.Close()
            End With
        End Sub
#End Region

    End Class
End Namespace
