' Drives the dependent-expense editor screen by turning its field values into a State snapshot. It
' combines that snapshot with the data binder's dirty flag to set state-level and modal-level
' permissions on the answer combo box, the add buttons, the grid edit buttons and the save and
' cancel buttons. Add, edit and double-click handlers open child editor dialogs for expenses or
' providers, then reload the whole screen or only the affected grid when the dialog reports a
' change. Saving runs the binder's pre-save check, then a custom pre-save hook, then the binder
' save, and finishes by closing, reloading or resetting as the configuration flags decide.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures

Namespace TaxReturn_DependentExpense.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration passed in at construction. Every method reaches fields, the data
    ''' binder, the dialog form and the abort/close flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot written only by RefreshState. RefreshState_TaxDependentExpenseGrid builds its own
    ''' local snapshot and does not update this one.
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

#Region "Button/Save Handlers"

    ''' <summary>
    ''' Opens the expense editor to add a new expense on the current tax return. The screen reloads
    ''' only when it has no unsaved edits, so a refresh never discards pending changes. It also
    ''' needs the dialog either not cancelled or reporting row-version validation. While the screen
    ''' is dirty nothing reloads here, and the add button is disabled by
    ''' Main_RefreshControlPermissions in that case anyway.
    ''' </summary>
    Public Sub MAIN_ADDTAXDEPENDENTEXPENSEBUTTON_Click(sender As Object, e As EventArgs)
        Dim ssParameters As New TELRAREL.Main.Screens.TaxDependentExpense.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID}
        Dim scPopupResult = MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxDependentExpense.Editor.Configuration), ssParameters)
        If Not _cfg.DataBinder.IsDirty Then
            If scPopupResult.Result <> DialogResult.Cancel OrElse scPopupResult.HasRowVersionValidation Then
                _cfg.Refresh()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same flow as the add-expense handler, but it opens the provider editor for the current tax
    ''' return.
    ''' </summary>
    Public Sub MAIN_ADDTAXDEPENDENTPROVIDERBUTTON_Click(sender As Object, e As EventArgs)
        Dim ssParameters As New TELRAREL.Main.Screens.TaxDependentProvider.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID}
        Dim scPopupResult = MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxDependentProvider.Editor.Configuration), ssParameters)
        If Not _cfg.DataBinder.IsDirty Then
            If scPopupResult.Result <> DialogResult.Cancel OrElse scPopupResult.HasRowVersionValidation Then
                _cfg.Refresh()
            End If
        End If
    End Sub


    ''' <summary>
    ''' F7 and F8 move focus between controls. F12 and F11 only highlight the save or cancel button.
    ''' Alt+S and Alt+C actually run save or cancel. In VB the comparison binds tighter than And, so
    ''' each Alt test reads as e.Alt And (KeyCode = key).
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If (e.KeyCode = Keys.F7) Then
                    ' select next control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf (e.KeyCode = Keys.F8) Then
                    ' select previous control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' The shortcut acts only when the button itself would accept a click. The
                    ' button is selected before its handler is called directly with no sender or
                    ' event args.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException supplies its own message, parameter text and user message to
            ' the abort path. Any other exception passes only the exception object.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "KeyDown")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "KeyDown")
        Finally
            ' This check sits in Finally, so it runs whether or not this method caught anything.
            ' An abort flagged by a method called from here therefore also raises the screen
            ' critical error.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "RefreshGrids"
    ''' <summary>
    ''' Initialises each grid on first use and reloads its data when the screen is not yet
    ''' initialised, the grid is dirty, or its cached data is no longer valid. After a reload the
    ''' grid's dependency permission goes back to Write. For example, on an initialised screen with
    ''' a clean grid and valid data, no reload happens and the existing rows stay.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(Optional sender As Object = Nothing, Optional e As System.EventArgs = Nothing)
        If Not _cfg.Fields.TaxDependentExpenseGrid.IsInitialised Then
            _cfg.Fields.TaxDependentExpenseGrid.Initialise()
        End If
        ' Only the expense grid has a state rule. It is recomputed before the reload decision, so
        ' its disabled state is current even when the data is not reloaded.
        _cfg.BusinessLogic.RefreshState_TaxDependentExpenseGrid()
        If Not _cfg.IsInitialised OrElse _cfg.Fields.TaxDependentExpenseGrid.IsDirty OrElse Not TaxDependentExpenseGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_TaxDependentExpenseGrid()
            _cfg.Fields.TaxDependentExpenseGrid.ControlPermissions.DependencyPermissionType = PermissionType.Write
        End If
        If Not _cfg.Fields.TaxDependentProviderGrid.IsInitialised Then
            _cfg.Fields.TaxDependentProviderGrid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse _cfg.Fields.TaxDependentProviderGrid.IsDirty OrElse Not TaxDependentProviderGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_TaxDependentProviderGrid()
            _cfg.Fields.TaxDependentProviderGrid.ControlPermissions.DependencyPermissionType = PermissionType.Write
        End If
    End Sub
#End Region

#Region "TAXDEPENDENTEXPENSEGRID"

    ''' <summary>
    ''' Clears the grid's state permission first, so a Disabled left from an earlier pass does not
    ''' stick once expenses exist. It then disables the grid only when the fresh snapshot reports no
    ''' dependent expense.
    ''' </summary>
    Public Sub RefreshState_TaxDependentExpenseGrid()
        Try
            With _cfg.Fields
                Dim gridState As State = GetState()
                .TaxDependentExpenseGrid.ControlPermissions.ResetState()
                If gridState.HasNoTaxDependentExpense Then .TaxDependentExpenseGrid.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "RefreshState_TaxDependentExpenseGrid")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "RefreshState_TaxDependentExpenseGrid")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only the named edit button is handled, and rows without an expense ID are ignored. When the
    ''' dialog reports a change on a dirty screen, only this grid reloads so unsaved field edits
    ''' survive. On a clean screen the whole screen is refreshed.
    ''' </summary>
    Public Sub TaxDependentExpenseGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "TAXDEPENDENTEXPENSEGRID_EDITTAXDEPENDENTEXPENSEBUTTON"
                    If row.Value(.TaxDependentExpenseGrid_Columns.TaxDependentExpenseID) IsNot Nothing Then
                        Dim ssParameters = New TELRAREL.Main.Screens.TaxDependentExpense.Editor.SpawnParameters With {.TaxDependentExpenseID = row.Value(_cfg.Fields.TaxDependentExpenseGrid_Columns.TaxDependentExpenseID)}
                        Dim scPopupResult = MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxDependentExpense.Editor.Configuration), ssParameters)
                        If scPopupResult.Result <> DialogResult.Cancel OrElse scPopupResult.HasRowVersionValidation Then
                            If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxDependentExpenseGrid() Else _cfg.Refresh()
                        End If
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' A double-click behaves like pressing the edit button when the button has Write permission.
    ''' It also does so when the button has ReadOnly permission and is neither a data action nor
    ''' modal. While the screen is dirty, the edit button's modal permission is ReadOnly, so this
    ''' second branch decides whether editing is still reachable.
    ''' </summary>
    Friend Sub TaxDependentExpenseGrid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            If .TaxDependentExpenseGrid_Columns.EditTaxDependentExpenseButton.ControlPermissions.CurrentPermissionType = PermissionType.Write OrElse
                (.TaxDependentExpenseGrid_Columns.EditTaxDependentExpenseButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                 Not .TaxDependentExpenseGrid_Columns.EditTaxDependentExpenseButton.IsDataAction AndAlso Not .TaxDependentExpenseGrid_Columns.EditTaxDependentExpenseButton.ControlPermissions.IsModal) Then
                TaxDependentExpenseGrid_ButtonClick(sender, "TAXDEPENDENTEXPENSEGRID_EDITTAXDEPENDENTEXPENSEBUTTON", row)
            End If
        End With
    End Sub
#End Region

#Region "TAXDEPENDENTPROVIDERGRID"

    ''' <summary>
    ''' Provider counterpart of the expense grid handler. It keys on the provider ID column, opens
    ''' the provider editor, and reloads the provider grid or the whole screen by the same dirty
    ''' rule.
    ''' </summary>
    Public Sub TaxDependentProviderGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "TAXDEPENDENTPROVIDERGRID_EDITTAXDEPENDENTPROVIDERBUTTON"
                    If row.Value(.TaxDependentProviderGrid_Columns.TaxDependentProviderID) IsNot Nothing Then
                        Dim ssParameters = New TELRAREL.Main.Screens.TaxDependentProvider.Editor.SpawnParameters With {.TaxDependentProviderID = row.Value(_cfg.Fields.TaxDependentProviderGrid_Columns.TaxDependentProviderID)}
                        Dim scPopupResult = MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxDependentProvider.Editor.Configuration), ssParameters)
                        If scPopupResult.Result <> DialogResult.Cancel OrElse scPopupResult.HasRowVersionValidation Then
                            If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxDependentProviderGrid() Else _cfg.Refresh()
                        End If
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Same double-click permission rule as the expense grid, applied to the provider edit button.
    ''' </summary>
    Friend Sub TaxDependentProviderGrid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            If .TaxDependentProviderGrid_Columns.EditTaxDependentProviderButton.ControlPermissions.CurrentPermissionType = PermissionType.Write OrElse
                (.TaxDependentProviderGrid_Columns.EditTaxDependentProviderButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                 Not .TaxDependentProviderGrid_Columns.EditTaxDependentProviderButton.IsDataAction AndAlso Not .TaxDependentProviderGrid_Columns.EditTaxDependentProviderButton.ControlPermissions.IsModal) Then
                TaxDependentProviderGrid_ButtonClick(sender, "TAXDEPENDENTPROVIDERGRID_EDITTAXDEPENDENTPROVIDERBUTTON", row)
            End If
        End With
    End Sub
#End Region

#Region "Control Changes"

#Region "DependentExpenseYNAnswerID"

    ''' <summary>
    ''' The binder is marked dirty before permissions are recalculated, so
    ''' Main_RefreshControlPermissions sees the new state and disables the add buttons while
    ''' enabling save. The interaction type None leaves the combo box's own modal permission
    ''' untouched while the user is still using it.
    ''' </summary>
    Public Sub DependentExpenseYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                ' make some permissions dependant on IsDirty state
                ' ---------------------------------------------------
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "DependentExpenseYNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "DependentExpenseYNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#End Region

#Region "Refresh"

    ''' <summary>
    ''' Dirty flag seen on the previous permission pass. The dirty and click modal permissions are
    ''' rewritten only when the current flag differs from it. Because it starts False, a first call
    ''' on a clean screen skips that block.
    ''' </summary>
    Dim _Main_PreviousPermissionsStateDirty As Boolean = False

    ''' <summary>
    ''' When the screen is dirty, the add buttons become Disabled, the grid edit buttons become
    ''' ReadOnly, and the combo box becomes ReadOnly on DropDown or Click interactions. When it
    ''' turns clean again, all of these return to Write. Save is Write only while dirty, and Cancel
    ''' is always Write. For example, the first edit flips the flag from False to True, so the add
    ''' buttons become Disabled, the edit buttons ReadOnly and Save Write.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
        Dim dirtyPermission, clickPermission As RalnoRo.WinForms.Security.PermissionType
        With _cfg.Fields
            Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isGrid = True
            If IsDirty <> _Main_PreviousPermissionsStateDirty Then
                ' after this we will reset the "previous" state, so lets just make sure that's now what we want ...
                _Main_PreviousPermissionsStateDirty = IsDirty
                ' dirty permissions
                If IsDirty Then
                    dirtyPermission = PermissionType.ReadOnly
                    clickPermission = PermissionType.Disabled
                Else
                    dirtyPermission = PermissionType.Write
                    clickPermission = PermissionType.Write
                End If
                ' set the dirty/modal permissions
                If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.DropDown Then
                    .DependentExpenseYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = dirtyPermission
                ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None Then
                ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Click Then
                    .DependentExpenseYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = dirtyPermission
                End If

                ' set the click/dirty permissions
                .Main_AddTaxDependentExpenseButton.ControlPermissions.ModalPermissionType = clickPermission
                .Main_AddTaxDependentProviderButton.ControlPermissions.ModalPermissionType = clickPermission
                .TaxDependentExpenseGrid_Columns.EditTaxDependentExpenseButton.ControlPermissions.ModalPermissionType = dirtyPermission
                .TaxDependentProviderGrid_Columns.EditTaxDependentProviderButton.ControlPermissions.ModalPermissionType = dirtyPermission
            End If

            ' isGrid is True here, so the save button's modal permission follows the dirty flag
            ' alone.
            If IsDirty AndAlso isGrid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else : .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            ' A clean screen restores the cancel button's default caption. A dirty one shows
            ' "&Cancel", where the ampersand underlines C to match the Alt+C shortcut handled in
            ' KeyDown.
            If Not IsDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write

            ' -----------------
            '     grids
            ' -----------------
            .TaxDependentExpenseGrid.ApplyPermissionType()
            .TaxDependentProviderGrid.ApplyPermissionType()

        End With
    End Sub

    ''' <summary>
    ''' Builds the snapshot from six positional values: no tax return ID, answer is not yes, has a
    ''' tax return ID, no dependent expense, invalid nationality, and final status. Reordering the
    ''' arguments would change which flag is which. The second value is False only when an answer is
    ''' selected and its row's ISYES field matches True. So no selection gives True, and a selected
    ''' "no" row also gives True.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Dim newState = New State(Not .TaxReturnID.HasValue,
                                     If(.DependentExpenseYNAnswerIDComboBox.SelectedValue.HasValue AndAlso TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.DependentExpenseYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True), False, True),
                                     .TaxReturnID.HasValue,
                                     TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasTaxDependentExpense, False),
                                     TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                                     TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))

            Return newState
        End With
    End Function

    ''' <summary>
    ''' Stores a new snapshot, resets the state permissions of four controls, and re-applies
    ''' restrictions from the snapshot. Invalid nationality or final status makes the combo box and
    ''' save button ReadOnly and both add buttons Disabled. An answer other than yes disables only
    ''' the add-expense button. For example, answer "no" with a valid nationality and a non-final
    ''' return leaves add-provider enabled.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                ' -----------------------
                '    control permissions
                ' -----------------------
                .MainSaveButton.ControlPermissions.ResetState()
                .DependentExpenseYNAnswerIDComboBox.ControlPermissions.ResetState()
                .Main_AddTaxDependentExpenseButton.ControlPermissions.ResetState()
                .Main_AddTaxDependentProviderButton.ControlPermissions.ResetState()
                If _currentState.IsNotValidNationality Then .DependentExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If _currentState.TaxReturnStatusID_IsFinal Then .DependentExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If _currentState.DependentExpenseYNAnswerID_IsNotYes Then .Main_AddTaxDependentExpenseButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.IsNotValidNationality Then .Main_AddTaxDependentExpenseButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxDependentExpenseButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.IsNotValidNationality Then .Main_AddTaxDependentProviderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxDependentProviderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                ' Permissions are applied only after every state rule has been set, so a control
                ' never shows an intermediate value while several rules target it.
                .DependentExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxDependentExpenseButton.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxDependentProviderButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "RefreshState")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "RefreshState")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "Custom Actions"

    ''' <summary>
    ''' Runs only when the save button has Write permission and the binder's pre-save check passes.
    ''' If the custom pre-save hook fails, its message is shown when it has one and the save stops.
    ''' If the hook throws, the exception is logged and shown, and the save also stops. IsValid
    ''' stays True in this method, so the outcome after the binder save depends on the saved result.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim IsValid As Boolean = True

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso _cfg.DataBinder.Main_PreSave Then

                ' -----------------------------------
                '  custom methods pre checks
                ' -----------------------------------
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DependentExpense\TaxReturn_DependentExpense.Editor\BusinessLogic.vb", "MainSaveButton_Click")
                    MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                    Exit Sub
                End Try

                ' -------------------
                '   SaveData
                ' -------------------
                Dim saved As Boolean = _cfg.DataBinder.Main_Save

                If saved And IsValid Then
                    ' Close-on-save sets the dialog result to OK. If reset-on-save is also set,
                    ' the full reset further down still runs afterwards.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        ' we are staying the same
                        _cfg.IsInitialised = False
                        ' Copies the tax return ID now shown on the screen into the spawn
                        ' parameters, so the reload after clearing IsInitialised targets the same
                        ' record.
                        _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                        _cfg.Refresh()
                    End If
                End If

                ' -------------------------
                '  full reset after save
                ' -------------------------
                If saved And IsValid AndAlso _cfg.IsResetOnSave Then
                    ' Clearing IsInitialised makes the following refresh reload both grids,
                    ' because RefreshGrids_MainTab checks this flag.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' The result is set to Cancel before the dialog closes, so a caller checking the dialog
    ''' outcome sees a cancellation. This holds whether the click came from the button or from
    ''' Alt+C.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

#End Region

End Class
End Namespace
