' Runs the editor screen for one self-employment expense record. It reacts to shortcut keys and
' field changes, decides which inputs and buttons are editable, and carries out save, cancel and
' delete. Shared state lives in the injected Configuration: its Fields, DataBinder, DialogForm and
' abort flag. The only state held here is the State snapshot. Field-change handlers mark the
' binder dirty and then call Main_RefreshControlPermissions, which asks Main_IsValid whether
' saving is allowed. An expense-type change also calls RefreshState, which rebuilds State through
' GetState and reapplies the state-driven permissions. Event handlers other than the button clicks
' record any exception with SetAbortAndClose and then call MainForm.ScreenCriticalError in
' Finally.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports Security = RalnoRo.WinForms.Security
Namespace TaxSelfEmploymentExpense_US.Editor
    ''' <summary>
    ''' Holds no field data of its own. Every handler reads and writes the controls through
    ''' _cfg.Fields, so it must run against a Configuration whose Fields and DataBinder are already
    ''' set up.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot built by GetState. Only RefreshState replaces it, so it can lag behind the
        ''' fields until RefreshState runs again.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
        ''' <summary>
        ''' Only stores the configuration. CurrentState holds no computed snapshot until
        ''' RefreshState first runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Generic Subs"
        ''' <summary>
        ''' The key checks run in order, so a plain F-key wins before the Alt combinations are
        ''' tested. F12 and F11 only highlight their buttons, while Alt+S and Alt+C act only when
        ''' that button's current permission is Edit.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        ' F7 passes False and F8 passes True, starting from whichever control
                        ' currently has focus on the screen.
                        .SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        .SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.MainSaveButton.Select()
                            ' The click handler is called directly with Nothing arguments, which
                            ' it never reads. It repeats the Edit-permission check itself before
                            ' saving.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.MainCancelButton.Select()
                            ' Cancel closes the dialog outright, with no dirty-data prompt, just
                            ' as a mouse click would.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' ScreenDataException carries its own parameter text and user message, so these
                ' are forwarded rather than using the one-argument overload.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs on success as well, so the screen is closed whenever the abort flag
                ' is set, not only when this handler threw.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


#Region "Field Updates"
        ''' <summary>
        ''' Clears the business selection first, so a choice made under a previous tax return cannot
        ''' survive the change. With a return, the combo is made editable and refilled from that
        ''' return's self-employment list. Without one, it is reduced to Show. The final-status flag
        ''' is then recomputed for the new return.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    .TaxSelfEmploymentIDComboBox.SelectedValue = Nothing
                    If .TaxReturnID.HasValue Then
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
                        SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.Get(.TaxReturnID, Nothing, True, False, Nothing)
                        ' A failed list load is turned into a ScreenDataException so the catch
                        ' below aborts the screen with the load's own error details.
                        If Not SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Success Then
                            Throw New ScreenDataException(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM, False, False)
                        End If
                        ' Events are suppressed while the combo is refilled, so its
                        ' SelectedValueChanged handler does not fire and mark the form dirty
                        ' during the reload.
                        WFSV.IsSuppressEvents = True
                        Call .TaxSelfEmploymentIDComboBox.Initialize(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Data,
                        TaxSelfEmployment_USSimpleList.Fields.TAXSELFEMPLOYMENTID, TaxSelfEmployment_USSimpleList.Fields.BUSINESSFULLNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Show
                    End If
                    If .TaxReturnID.HasValue Then
                        ' Only the final-status flag is taken from the tax return. RefreshState is
                        ' not called here, so the permissions based on that flag change on the
                        ' next refresh.
                        .TaxReturnStatusID_IsFinal = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing), CacheItem).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                    Else
                        .TaxReturnStatusID_IsFinal = False
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' A change to the amount only affects dirty state and button permissions. State is not
        ''' rebuilt, because no State value depends on the amount.
        ''' </summary>
        Public Sub ExpenseAmtTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(UserInteractionType.Change)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Between these two checks the description is cleared on every type change, whether or not
        ''' a type is selected. The IsOther flag is then looked up for the new type, or forced False
        ''' when the type is cleared.
        ''' </summary>
        Public Sub ExpenseTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then
                        .OtherExpenseTextTextBox.Value = Nothing
                    End If
                    If .ExpenseTypeIDComboBox.SelectedValue.HasValue Then
                        .OtherExpenseTextTextBox.Value = Nothing
                    End If
                    If .ExpenseTypeIDComboBox.SelectedValue.HasValue Then
                        .IsOther = CType(RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue, Nothing, False, Nothing), CacheItem).GetSingleValue(Of Boolean)(ExpenseType.Fields.ISOTHER, True)
                    Else
                        .IsOther = False
                    End If
                    ' Called directly because setting IsOther does not raise this handler, and the
                    ' label must match the new flag before validation runs.
                    Call IsOther_TextChanged(sender, e)
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(UserInteractionType.Change)
                    ' This is the only field handler that rebuilds State. The Other-description
                    ' permissions depend on the selected type's ISOTHER value.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub OtherExpenseTextTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(UserInteractionType.Change)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The asterisk marks the description as required. That matches Main_IsValid, which rejects
        ''' an empty description only while IsOther is set.
        ''' </summary>
        Public Sub IsOther_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .IsOther Then
                        .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
                    Else
                        .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The currency code follows the chosen business record and is emptied when no business is
        ''' selected.
        ''' </summary>
        Public Sub TaxSelfEmploymentIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .TaxSelfEmploymentIDComboBox.SelectedValue.HasValue Then
                        .CurrencyCodeTextBox.Value = CType(RENNONOR.DataLayer.TaxSelfEmployment.Get(.TaxSelfEmploymentIDComboBox.SelectedValue, Nothing), CacheItem).GetSingleValue(Of String)(TaxSelfEmployment.Fields.CURRENCYCODE, True)
                    Else
                        .CurrencyCodeTextBox.Value = Nothing
                    End If
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(UserInteractionType.Change)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region


#Region "Permissions"
        ''' <summary>
        ''' Save is Edit only when the form is both dirty and valid. Cancel is always Edit, and
        ''' Delete is Edit only for a record that already has an ID. For example, a dirty form with
        ''' an empty amount fails Main_IsValid, so Save becomes Disabled while Cancel shows
        ''' "&amp;Cancel".
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            Static lastIsDirty As Boolean
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty()
                Dim isValid As Boolean = True
                If Not Main_IsValid() Then isValid = False
                If isDirty <> lastIsDirty Then lastIsDirty = isDirty
                If isDirty AndAlso (isValid <> False) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If
                ' A clean form gets its default Cancel caption back. A dirty one shows "&Cancel",
                ' with C as the mnemonic that matches the Alt+C shortcut.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' These are modal permission layers. RefreshState separately sets the state layer,
                ' and ApplyPermissionType there combines them.
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                If .TaxSelfEmploymentExpenseID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns False at the first missing required value: tax return, amount, expense type,
        ''' description (only when IsOther), then business. For example, an "Other" type with an
        ''' empty description returns False even when everything else is filled.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If Not .TaxReturnID.HasValue Then
                    Return False
                End If
                If .ExpenseAmtTextBox.Value Is Nothing Then
                    Return False
                End If
                If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then
                    Return False
                End If
                If .IsOther AndAlso (.OtherExpenseTextTextBox.Value Is Nothing) Then
                    Return False
                End If
                If Not .TaxSelfEmploymentIDComboBox.SelectedValue.HasValue Then
                    Return False
                End If
                Return True
            End With
        End Function

#End Region
#End Region

#Region "State Logic"
        ''' <summary>
        ''' Builds the snapshot from five values: new record (no ID), existing record, not-Other
        ''' type, proforma data and final return. The not-Other value is True when no type is
        ''' selected. Because of OrElse, the selected row's ISOTHER column is only read when a value
        ''' exists.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                GetState = New State(Not .TaxSelfEmploymentExpenseID.HasValue, .TaxSelfEmploymentExpenseID.HasValue, Not .ExpenseTypeIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.ExpenseTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ExpenseType.Fields.ISOTHER), True), GeneralHelpers.ExactMatch(.HasProformaData, True), GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' Resets all six controls before evaluating any condition, so a restriction from the
        ''' previous state cannot linger. Each matching condition sets Show, so several conditions
        ''' on one control act as an OR. ApplyPermissionType runs last, once all conditions have
        ''' been settled.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .ExpenseAmtTextBox.ControlPermissions.ResetState()
                    .ExpenseTypeIDComboBox.ControlPermissions.ResetState()
                    .OtherExpenseTextTextBox.ControlPermissions.ResetState()
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.ResetState()
                    ' For a final return, every control touched here ends at Show, including Save
                    ' and Delete. Outside a final return, the amount is never restricted by state.
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .ExpenseAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    ' For an existing record, the type and description are locked, but the amount
                    ' and business can still change unless proforma or final rules apply.
                    If _currentState.Edit Then
                        .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    If _currentState.HasProformaData Then
                        .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    If _currentState.Edit Then
                        .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    ' The description is only open for a new record whose selected type is flagged
                    ' Other and has no proforma data on a non-final return.
                    If _currentState.ExpenseTypeID_IsNotOther Then
                        .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    If _currentState.HasProformaData Then
                        .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    If _currentState.HasProformaData Then
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                        .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Show
                    End If
                    .ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Button Actions"
        ''' <summary>
        ''' Saves only when the Save button is currently Edit and Main_PreSave agrees. A failed
        ''' Main_Save leaves the screen as it is.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim success As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit AndAlso _cfg.DataBinder.Main_PreSave() Then
                    Dim saveSuccess = _cfg.DataBinder.Main_Save()
                    ' Both flags are checked independently. With IsCloseOnSave and IsResetOnSave
                    ' both True, DialogResult is set to OK and the reset-refresh below also runs.
                    If saveSuccess And success Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            ' Non-reset refreshes receive this record's ID through the spawn
                            ' parameters. A reset refresh in the next block leaves them untouched.
                            _cfg.SpawnParameters.TaxSelfEmploymentExpenseID = .TaxSelfEmploymentExpenseID
                            _cfg.Refresh()
                        End If
                    End If
                    If saveSuccess And success Then
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Does not check dirty state or ask for confirmation. Unsaved edits are discarded by
        ''' closing.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

        ''' <summary>
        ''' A No answer or a failed Delete leaves the dialog open with no result set. This handler
        ''' does not check the Delete button's permission itself.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    If _cfg.DataBinder.Delete() Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub
#End Region
    End Class
End Namespace
