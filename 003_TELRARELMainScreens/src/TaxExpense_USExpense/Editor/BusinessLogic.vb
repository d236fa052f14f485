' Drives the editor screen for one tax expense record: it handles shortcut keys and field changes,
' looks up dependent values through the data layer, checks that required values are present, and
' sets permissions for the save, cancel and delete buttons and the editable fields. Field handlers
' mark the data binder dirty and then call Main_RefreshControlPermissions, while the expense type
' handler also calls RefreshState, which rebuilds the State snapshot and locks fields from it.
' Every event handler sends its exceptions to _cfg.SetAbortAndClose, then in Finally calls
' MainForm.ScreenCriticalError when the configuration is flagged to abort. The save, cancel and
' delete handlers end the dialog or reload the screen through the shared Configuration object.
Option Explicit On
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.DataAccessLayer
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports Security = RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Namespace TaxExpense_USExpense.Editor
''' <summary>
''' Keeps no screen data of its own apart from the last computed state; fields, controls, the data
''' binder and the dialog form are all reached through _cfg.
''' </summary>
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Returns the snapshot last stored by RefreshState, and stays Nothing until RefreshState has
    ''' run once.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#Region "Initialisation"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "Interaction"
    ''' <summary>
    ''' F7 and F8 move focus backward and forward from the active control, and F12 and F11 highlight
    ''' save and cancel. Alt+S and Alt+C run the matching click handler, but only when that button's
    ''' current permission is Enabled. Each matched key returns at once, so only the first matching
    ''' branch runs.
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
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        ' Nothing is passed for sender and e because the click handlers never read
                        ' them.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Return
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Return
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        'to trap a key down when an inner control such as grid has focus, use the keyDown of the main form, look for the active grid and perform actions using grid functions like _grid.GetSelectedRecords()
    End Sub
#End Region

#Region " Control Events "
    ''' <summary>
    ''' Keeps the currency code box in step with CurrencyID by fetching that currency and reading
    ''' its code column; with no ID the code is cleared.
    ''' </summary>
    Public Sub CurrencyID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .CurrencyID.HasValue Then .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Currency.Get(.CurrencyID, False, False, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.Currency.Fields.CURRENCYCODE, True) Else .CurrencyCodeTextBox.Value = Nothing
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' The type combo is cleared first, so a type from the old category never survives. With a
    ''' category it is enabled through its dependency permission and refilled with that category's
    ''' types. Without one it is disabled.
    ''' </summary>
    Public Sub ExpenseCategoryID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                .ExpenseTypeIDComboBox.SelectedValue = Nothing
                If .ExpenseCategoryID.HasValue Then
                    .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                    SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType.Get(Nothing, .ExpenseCategoryID, False, Nothing)
                    ' A failed lookup is turned into a ScreenDataException, so the handler aborts
                    ' instead of filling the combo from a failed result.
                    If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM, False, False)
                    ' Event suppression is switched on only around filling the combo.
                    WFSV.IsSuppressEvents = True
                    .ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, ExpenseType.Fields.EXPENSETYPEID, ExpenseType.Fields.EXPENSETYPENAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
                End If
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Caches whether the chosen tax return has a final status, and RefreshState uses this flag to
    ''' lock amount, type, description, save and delete. With no return selected the flag is False.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .TaxReturnID.HasValue Then
                    .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                Else
                    .TaxReturnStatusID_IsFinal = False
                End If
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Any amount edit marks the record dirty and recomputes button permissions, so Save can turn
    ''' Enabled as soon as the form becomes valid.
    ''' </summary>
    Public Sub ExpenseAmtTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown)
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Works like the amount handler: any edit to the description marks the record dirty and
    ''' recomputes button permissions.
    ''' </summary>
    Public Sub OtherExpenseTextTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown)
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Both branches clear the description, so every type change empties it, whether the new value
    ''' is set or empty. IsOther is then read from the selected type's ISOTHER column, or set to
    ''' False when no type is selected.
    ''' </summary>
    Public Sub ExpenseTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then .OtherExpenseTextTextBox.Value = Nothing
                If .ExpenseTypeIDComboBox.SelectedValue.HasValue Then .OtherExpenseTextTextBox.Value = Nothing
                If .ExpenseTypeIDComboBox.SelectedValue.HasValue Then .IsOther = RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue, Nothing, False, Nothing).GetSingleValue(Of Boolean)(ExpenseType.Fields.ISOTHER, True) Else .IsOther = False
                ' Called directly so the required-field asterisk follows the new IsOther value
                ' straight away.
                IsOther_TextChanged(sender, e)
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Unknown)
                ' Runs last, after IsOther and the dirty flag are updated, because the state
                ' decides from the selected row whether the description can be edited.
                RefreshState()
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' The trailing asterisk marks the description as required, which matches the IsOther rule in
    ''' Main_IsValid.
    ''' </summary>
    Public Sub IsOther_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .IsOther = True Then
                    .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
                Else
                    .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
                End If
            End With
        Catch ex As Structures.ScreenDataException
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

#Region " UI Refresh "
    ''' <summary>
    ''' Save is Enabled only when the record is dirty and Main_IsValid passes; otherwise it is
    ''' Highlighted. Cancel is always Enabled and reads "&amp;Cancel" once dirty. Delete is Enabled
    ''' only when TaxExpenseID is set. Example: a new, unedited record gives isDirty False, so Save
    ''' and Delete both become Highlighted.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Static lastIsDirty As Boolean
        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True
            If Not Main_IsValid() Then isValid = False
            If isDirty <> lastIsDirty Then lastIsDirty = isDirty
            If isDirty And isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Highlighted
            End If
            If Not isDirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            If .TaxExpenseID.HasValue Then .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled Else .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Highlighted
        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first missing required value: currency, category, tax return, amount, a
    ''' description when IsOther is True, and expense type. Example: IsOther True with an empty
    ''' description returns False, which leaves Save Highlighted.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .CurrencyID.HasValue Then Return False
            If Not .ExpenseCategoryID.HasValue Then Return False
            If Not .TaxReturnID.HasValue Then Return False
            If .ExpenseAmtTextBox.Value Is Nothing Then Return False
            If .IsOther = True AndAlso .OtherExpenseTextTextBox.Value Is Nothing Then Return False
            If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then Return False
            Return True
        End With
    End Function
#End Region

#Region " State Management "
#Disable Warning IDE1006 ' Naming Styles
    Private _currentState As State
#Enable Warning IDE1006 ' Naming Styles

    ''' <summary>
    ''' Fills the State in constructor order: new when TaxExpenseID is empty, edit when it is set,
    ''' type-is-not-other, the proforma flag and the final-status flag. Matching exactly against
    ''' True makes Nothing count as False.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(
                Not .TaxExpenseID.HasValue,
                .TaxExpenseID.HasValue,
                Not .ExpenseTypeIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.ExpenseTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ExpenseType.Fields.ISOTHER), True),
                GeneralHelpers.ExactMatch(.HasProformaData, True),
                GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
            )
        End With
    End Function

    ''' <summary>
    ''' Stores a fresh state, then rebuilds the state permission layer of five controls: reset each
    ''' one, let the matching rules set Disabled, then apply. The rules only ever disable, so their
    ''' order does not matter. Example: an existing record on a non-final return disables the type
    ''' combo and the description, and leaves amount, save and delete to their other permission
    ''' layers.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                ' Resetting first clears any lock left by an earlier state. Without it, a field
                ' disabled under a final return would stay disabled after the return changed.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .ExpenseAmtTextBox.ControlPermissions.ResetState()
                .OtherExpenseTextTextBox.ControlPermissions.ResetState()
                .ExpenseTypeIDComboBox.ControlPermissions.ResetState()

                If _currentState.TaxReturnStatusID_IsFinal Then .ExpenseAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                If _currentState.Edit Then .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                If _currentState.HasProformaData Then .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                If _currentState.Edit Then .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                If _currentState.ExpenseTypeID_IsNotOther Then .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                If _currentState.HasProformaData Then .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If

                ' Applied only after every rule has run, so each control takes its combined result
                ' once.
                .ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
                .OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
                .ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Structures.ScreenDataException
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

#Region "Buttons"
    ''' <summary>
    ''' Saves only when the save button is currently Enabled and Main_PreSave succeeds. After a
    ''' successful save, IsCloseOnSave sets the dialog result to OK. Otherwise, when IsResetOnSave
    ''' is off, the screen reloads the saved record by its ID. When IsResetOnSave is on, the second
    ''' block reloads without setting an ID.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim defaultDialogResult As Boolean = True
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
            _cfg.DataBinder.Main_PreSave() Then
                Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()
                If saveResult And defaultDialogResult Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            ' The current TaxExpenseID goes into the spawn parameters, so the
                            ' refresh reopens this same record.
                            _cfg.SpawnParameters.TaxExpenseID = .TaxExpenseID
                            _cfg.Refresh()
                        End If
                    End If
                End If
                If saveResult And defaultDialogResult Then
                    If _cfg.IsResetOnSave Then
                        ' Clearing IsInitialised before Refresh makes the screen initialise again,
                        ' here without carrying over an ID.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Cancels and closes at once, without asking about unsaved changes.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' AndAlso skips Delete when the user answers No. The dialog result becomes OK only
            ' when Delete returns True.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes AndAlso _cfg.DataBinder.Delete() Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
            End If
        End With
    End Sub
#End Region
End Class
End Namespace
