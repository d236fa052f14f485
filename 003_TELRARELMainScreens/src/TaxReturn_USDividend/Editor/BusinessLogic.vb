Imports RalnoRo
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_USDividend.Editor

    ''' <summary>
    ''' Screen logic of the section editor: answers mark the screen dirty, Save and Cancel, the
    ''' section's child records
    ''' and the locks worked out from the State flags, as in the sibling section editors.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The screen configuration this logic works through; every handler reads the fields, the
        ''' data binder and the dialog from it, and reports fatal errors back to it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the flags built by the most recent RefreshState call; until RefreshState first
        ''' runs it holds only the type's default value, so CurrentState is not meaningful before
        ''' then.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' The constructor only stores the configuration; no permissions or state are computed
        ''' until RefreshState and Main_RefreshControlPermissions are called.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward, F11 and F12 highlight Cancel and Save, and Alt+S and
        ''' Alt+C press the buttons.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            ' Any exception is passed to SetAbortAndClose, and a ScreenDataException also passes
            ' its parameter text and user message; the Finally block reports a critical error
            ' whenever the abort flag is set afterwards.
            Try
                With _cfg
                    ' Only the first matching branch runs, and the function key checks ignore
                    ' modifiers, so F7 and F8 act the same with or without Alt held.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt AndAlso e.KeyCode = Keys.S Then
                        ' The shortcut acts only when Save's current permission is Granted, so a
                        ' Save that is locked by state or disabled because nothing changed cannot
                        ' be triggered from the keyboard.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Granted Then
                            .Fields.MainSaveButton.Select()
                            ' The click handler is given Nothing for sender and args because it
                            ' reads neither, and it checks the permission again itself.
                            MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt AndAlso e.KeyCode = Keys.C Then
                        ' Cancel has the same permission guard as Save before the shortcut presses
                        ' it.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Granted Then
                            .Fields.MainCancelButton.Select()
                            CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The optional parameters let this be called directly as well as wired to an event.
        ''' Because OrElse short-circuits, Grid_DATA.IsValid is consulted only when the screen is
        ''' initialised and the grid is clean. For example, on first load IsInitialised is False, so
        ''' the grid is fetched without looking at the cache.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
            With _cfg.Fields
                If Not .Grid.IsInitialised Then .Grid.Initialise()
                If Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    _cfg.DataBinder.Refresh_Grid()
                End If
            End With
        End Sub

        Public Sub MAIN_ADDTAXDIVIDEND_USBUTTON_Click(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' A new record of the section belongs to this return; the grid is reloaded afterwards.
                    RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.TaxDividend_US.Editor.Configuration), New Screens.TaxDividend_US.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
                    ' The refresh runs once OpenDialog returns, whatever result the child dialog
                    ' ended with, so the grid and locks are rebuilt even after the child is
                    ' cancelled.
                    _cfg.Refresh()
                End With
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)
            Try
                Select Case buttonName
                    ' The button name must match this literal exactly; any other name falls
                    ' through the Select Case and nothing happens.
                    Case "GRID_EDITTAXDIVIDEND_USBUTTON"
                        ' A row with no TaxDividendID opens no dialog and skips the refresh.
                        If row.Value(Fields.Grid_Columns.TaxDividendID) IsNot Nothing Then
                            RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.TaxDividend_US.Editor.Configuration), New Screens.TaxDividend_US.Editor.SpawnParameters With {.TaxDividendID = row.Value(Fields.Grid_Columns.TaxDividendID)})
                            _cfg.Refresh()
                        End If
                End Select
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Friend access keeps this handler visible only inside the assembly, where the grid event
        ''' is wired.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)
            ' A double click does what the row's edit button does.
            Grid_ButtonClick(sender, "GRID_EDITTAXDIVIDEND_USBUTTON", row)
        End Sub

        Public Sub USDividendForm1099AnswerTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                ' The dirty flag is set before the permission refresh because
                ' Main_RefreshControlPermissions reads DataBinder.IsDirty to grant Save.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Normal)
                ' An answer can lock or unlock the fields that depend on it.
                RefreshState()
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub USDividendYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                ' This answer drives the USDividendYNAnswerID_IsNotYes flag in GetState, which
                ' locks the 1099 combo and the add button.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Normal)
                ' An answer can lock or unlock the fields that depend on it.
                RefreshState()
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Holds the dirty value seen by the last permission refresh; it is written only when the
        ''' binder's value differs from it.
        ''' </summary>
        Private _isDirty As Boolean

        ''' <summary>
        ''' Sets the modal permissions of Save and Cancel from the dirty flag; the state locks are set in
        ''' RefreshState.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                ' Example: on a freshly loaded screen IsDirty is False, so Save is Disabled and
                ' Cancel shows its default caption; after any answer changes, Save becomes Granted
                ' and Cancel reads Cancel.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                If isDirty <> _isDirty Then _isDirty = isDirty
                If isDirty Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Granted
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                End If
                ' Cancel shows its default caption while nothing has changed.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is always granted at the modal level, whether or not there are changes.
                .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Granted
            End With
        End Sub

        ''' <summary>
        ''' The argument order is the State constructor's.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                ' The first two flags are complements of whether a TaxReturnID is present.
                ' Example: with no Yes/No answer selected, SelectedValue.HasValue is False, so the
                ' Not(...) yields True and the not-Yes flag is set. The 1099 flag is True only
                ' when a value is selected and that row's ISYESFORALL column is True. VersionNo is
                ' compared as a nullable against 4 and against 1.
                Return New State(Not .TaxReturnID.HasValue,
                    .TaxReturnID.HasValue,
                    GeneralHelpers.ExactMatch(.HasTaxDividend_US, False),
                    GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                    GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
                    (.USDividendForm1099AnswerTypeIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(.USDividendForm1099AnswerTypeIDComboBox.SelectedDataRow.Field(Of Boolean)("ISYESFORALL"), True)),
                    Not (.USDividendYNAnswerIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(.USDividendYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True)),
                    GeneralHelpers.GreaterThanOrEqual(.VersionNo, New Integer?(4)),
                    GeneralHelpers.ExactMatch(.VersionNo, 1))
            End With
        End Function

        ''' <summary>
        ''' Resets every lock, then each true flag denies the controls it governs: a final return or an invalid
        ''' nationality locks the whole section, an answer other than Yes locks the fields of that answer.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' All four controls are reset before any deny, so a lock from an earlier state
                    ' does not linger after its flag turns False.
                    .USDividendForm1099AnswerTypeIDComboBox.ControlPermissions.ResetState()
                    .USDividendYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxDividend_USButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Each If only ever sets Denied and none sets Granted, so the order of these
                    ' lines does not matter and any one true flag is enough. Example: with a valid
                    ' nationality, a non-final return and the Yes/No answer set to No, only the
                    ' 1099 combo and the add button are denied, while the Yes/No combo and Save
                    ' stay usable. Save's state lock does not depend on either answer.
                    If _currentState.IsNotValidNationality Then .USDividendForm1099AnswerTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.TaxReturnStatusID_IsFinal Then .USDividendForm1099AnswerTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.USDividendYNAnswerID_IsNotYes Then .USDividendForm1099AnswerTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.IsNotValidNationality Then .USDividendYNAnswerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.TaxReturnStatusID_IsFinal Then .USDividendYNAnswerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.IsNotValidNationality Then .Main_AddTaxDividend_USButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxDividend_USButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.USDividendYNAnswerID_IsNotYes Then .Main_AddTaxDividend_USButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    ' The permissions are applied only after every flag has been evaluated, so
                    ' each control is updated once with its final state.
                    .USDividendForm1099AnswerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .USDividendYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxDividend_USButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' OrElse means Main_PreSave runs only when Save is granted. If either PreSave or
                ' Main_Save returns False, the method exits and the screen keeps its edits and
                ' stays dirty.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Granted OrElse Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
                If Not _cfg.DataBinder.Main_Save() Then Exit Sub
                ' Close-on-save ends the dialog with OK; otherwise the screen reloads the same return.
                If _cfg.IsCloseOnSave Then
                    ' Close-on-save only sets DialogResult here, whereas Cancel also calls Close
                    ' explicitly.
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    ' Clearing IsInitialised makes the next refresh reload the grid whatever the
                    ' cache holds. Copying the current TaxReturnID into the spawn parameters makes
                    ' that refresh load the same return again.
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                    _cfg.Refresh()
                Else
                    ' The reset path also clears IsInitialised, but it refreshes without writing
                    ' the TaxReturnID back into the spawn parameters.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            ' Cancel closes without checking the dirty flag, so unsaved changes are dropped.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            ' The result is set to Cancel before Close, so whoever opened the dialog sees Cancel
            ' as its result.
            _cfg.DialogForm.Close()
        End Sub

    End Class

End Namespace
