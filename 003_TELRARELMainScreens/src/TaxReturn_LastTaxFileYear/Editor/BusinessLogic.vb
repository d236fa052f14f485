' Drives an editor screen for a tax return's last tax-file year: keyboard shortcuts, field-change
' handlers, control permissions, save and cancel. All shared data comes through the Configuration
' held in _cfg (its Fields, DataBinder and dialog form), plus the last computed State. Edits mark
' the DataBinder dirty and call Main_RefreshControlPermissions, which shows or hides Save and
' relabels Cancel. A change of last-tax-file-year type also calls RefreshState, which rebuilds
' State through GetState and disables controls from it. Event handlers pass errors to
' SetAbortAndClose, then raise MainForm.ScreenCriticalError in Finally once the abort flag is set.
Imports TELRAREL.Common.Helpers, TELRAREL.Common.DAL.Silos, TELRAREL.Common.Structures, TELRAREL.Common.Enums
Imports RalnoRo.WinForms.Constants, RalnoRo.WinForms.Helpers, RalnoRo.WinForms.Security, RalnoRo.WinForms.Settings


Namespace TaxReturn_LastTaxFileYear.Editor
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Unset until RefreshState first runs; read by other code through CurrentState.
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
    ''' Select Case True runs only the first case whose condition holds. F7 and F8 differ only in
    ''' the Boolean given to SelectNextControl. F12 and F11 only highlight a button, while Alt+S and
    ''' Alt+C act.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                Select Case True
                    Case e.KeyCode = Keys.F7 : _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Case e.KeyCode = Keys.F8 : _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Case e.KeyCode = Keys.F12 : _cfg.Fields.MainSaveButton.Highlight()
                    Case e.Alt And e.KeyCode = Keys.S
                        ' Runs the save only when the button is enabled, so the shortcut cannot
                        ' bypass a disabled or hidden Save. MainSaveButton_Click checks the same
                        ' thing again.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then .Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    Case e.KeyCode = Keys.F11 : _cfg.Fields.MainCancelButton.Highlight()
                    Case e.Alt And e.KeyCode = Keys.C
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then .Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End Select
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Finally also runs when nothing was thrown, so an abort flag already set on _cfg
            ' raises the critical error here too.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub WorkflowTypeID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Clears the selection first, so a TaxFileBy value from the previous workflow type
                ' never survives into the new list.
                .TaxFileByIDComboBox.SelectedValue = Nothing
                If .WorkflowTypeID.HasValue Then
                    .TaxFileByIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    ' Loads only the TaxFileBy rows for the current workflow type and keeps the
                    ' result in the SCREENDATA cache item.
                    SCREENDATA.TaxFileByIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxFileBy.Get(Nothing, .WorkflowTypeID, Nothing)
                    ' A failed load becomes a ScreenDataException carrying the cache item. The
                    ' catch below turns it into an abort of the screen.
                    If Not SCREENDATA.TaxFileByIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxFileByIDComboBox_CACHEITEM, False, False)
                    ' Events are suppressed while the combo is filled and switched back on
                    ' afterwards.
                    WFSV.IsSuppressEvents = True
                    .TaxFileByIDComboBox.Initialize(SCREENDATA.TaxFileByIDComboBox_CACHEITEM.Data, TaxFileBy.Fields.TAXFILEBYID, TaxFileBy.Fields.TAXFILEBYNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    ' With no workflow type there is nothing to filter by, so the combo is
                    ' disabled at the dependency layer.
                    .TaxFileByIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub LastTaxFileYearTextTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub LastTaxFileYearTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Clearing the type also clears the text. The TaxFileBy selection is cleared in
                ' both branches (this line and the next), so any type change resets it.
                If Not .LastTaxFileYearTypeIDComboBox.SelectedValue.HasValue Then .LastTaxFileYearTextTextBox.Value = Nothing
                If Not .LastTaxFileYearTypeIDComboBox.SelectedValue.HasValue Then .TaxFileByIDComboBox.SelectedValue = Nothing
                If .LastTaxFileYearTypeIDComboBox.SelectedValue.HasValue Then .TaxFileByIDComboBox.SelectedValue = Nothing
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
                ' Needed because HasNoLastTaxFileYearTypeID and
                ' LastTaxFileYearTypeID_IsNeverOrOther in State both depend on this combo.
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
    Public Sub TaxFileByIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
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
    ''' Sets only the modal permission layer and the Cancel caption; state-based disabling is left
    ''' to RefreshState.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
        With _cfg.Fields
            Dim hasDirty As Boolean = _cfg.DataBinder.IsDirty
            Static lastDirtyState As Boolean
            Dim deltaDetection As Boolean = True
            If lastDirtyState <> hasDirty Then lastDirtyState = hasDirty
            ' deltaDetection is always True, so Save is enabled exactly when the binder is dirty
            ' and otherwise hidden without taking space.
            If hasDirty AndAlso deltaDetection Then .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenNoSpace
            ' When dirty, Cancel reads "&Cancel" (Alt+C). Otherwise its caption is reset.
            If Not hasDirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        End With
    End Sub
    ''' <summary>
    ''' Arguments are positional in the State constructor. The first two are opposites taken from
    ''' TaxReturnID. The nullable flags are compared with True through ExactMatch.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            ' The fifth value is true when no type is chosen or the chosen row's ISNEVEROROTHER is
            ' true. OrElse keeps SelectedDataRow from being read when nothing is selected.
            Return New State(Not .TaxReturnID.HasValue,
                             .TaxReturnID.HasValue,
                             Not .LastTaxFileYearTypeIDComboBox.SelectedValue.HasValue,
                             GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                             Not .LastTaxFileYearTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.LastTaxFileYearTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(LastTaxFileYearType.Fields.ISNEVEROROTHER), True),
                             GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
        End With
    End Function
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                ' Each state permission is reset before the conditions are applied, so a control
                ' disabled under the previous State becomes available again once its conditions
                ' clear.
                .MainSaveButton.ControlPermissions.ResetState()
                .LastTaxFileYearTextTextBox.ControlPermissions.ResetState()
                .LastTaxFileYearTypeIDComboBox.ControlPermissions.ResetState()
                .TaxFileByIDComboBox.ControlPermissions.ResetState()
                ' The conditions only ever set Disabled, so their order does not matter and they
                ' combine as OR. For example, with a type chosen, a valid nationality and a
                ' non-final return, only TaxFileBy can be disabled, through ISNEVEROROTHER.
                If _currentState.HasNoLastTaxFileYearTypeID Then .LastTaxFileYearTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.IsNotValidNationality Then .LastTaxFileYearTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then .LastTaxFileYearTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.IsNotValidNationality Then .LastTaxFileYearTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then .LastTaxFileYearTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.IsNotValidNationality Then .TaxFileByIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.LastTaxFileYearTypeID_IsNeverOrOther Then .TaxFileByIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then .TaxFileByIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                ' Permission types take effect on the controls only after these Apply calls.
                .LastTaxFileYearTextTextBox.ControlPermissions.ApplyPermissionType()
                .LastTaxFileYearTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TaxFileByIDComboBox.ControlPermissions.ApplyPermissionType()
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
    ''' <summary>
    ''' success is never changed from True, so the outcome rests on PreSave allowing the save and
    ''' Main_Save reporting success. A failure in either leaves the screen as it is.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim success As Boolean = True
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                If _cfg.DataBinder.Main_PreSave() Then
                    Dim saveSuccess As Boolean = _cfg.DataBinder.Main_Save()
                    If saveSuccess And success Then
                        ' With close-on-save, the dialog result is set to OK. Otherwise, unless
                        ' reset-on-save is set, the screen reinitialises with the saved
                        ' TaxReturnID, so a newly created return reloads as an existing one.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If
                    ' Reset-on-save refreshes without passing TaxReturnID. If close-on-save is
                    ' also set, both the OK result and this refresh happen.
                    If saveSuccess And success AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Closes with Cancel without checking the dirty flag; nothing is saved on this path.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub
End Class
End Namespace
