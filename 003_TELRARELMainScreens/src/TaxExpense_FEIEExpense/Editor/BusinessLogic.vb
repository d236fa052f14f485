' Runs the logic behind an editor dialog for a single tax expense record. It handles shortcut
' keys, recalculates dependent values when fields change, decides whether Save, Cancel and Delete
' are usable, locks fields from a computed State, and carries out save, cancel and delete. Field
' handlers mark the DataBinder dirty and call Main_RefreshControlPermissions, which uses
' Main_IsValid to decide whether Save is enabled. A change of expense type recalculates IsOther,
' updates the label through IsOther_TextChanged, and then calls RefreshState, which builds a State
' with GetState and applies it as a second permission layer. Everything is reached through the
' shared _cfg configuration. The key handler, the field handlers and RefreshState send exceptions
' to _cfg.SetAbortAndClose and then to MainForm.ScreenCriticalError, while the click handlers have
' no such handling.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace TaxExpense_FEIEExpense.Editor
Public Class BusinessLogic
    ''' <summary>
    ''' Screen configuration given to the constructor, through which every field, the DataBinder,
    ''' the dialog form and the spawn parameters are reached; it is ReadOnly, so an instance serves
    ''' one configuration for its whole life.
    ''' </summary>
    Private ReadOnly _cfg As TELRAREL.Main.Screens.TaxExpense_FEIEExpense.Editor.Configuration
    ''' <summary>
    ''' Assigned only by RefreshState, so it stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Last dirty flag seen by Main_RefreshControlPermissions; it is overwritten whenever the
    ''' DataBinder's IsDirty differs from it.
    ''' </summary>
    Dim _Main_CapturedIsDirtyState As Boolean

#Region " Properties "
    ''' <summary>
    ''' Current state
    ''' </summary>
    ''' <returns>State</returns>
    Friend ReadOnly Property CurrentState As State
        Get
            ' Hands back the State computed by the most recent RefreshState call, or Nothing if
            ' there has been none.
            Return _currentState
        End Get
    End Property

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Public Sub New(ByVal config As TELRAREL.Main.Screens.TaxExpense_FEIEExpense.Editor.Configuration)
        ' The configuration is kept by reference, so changes made to its fields and flags
        ' elsewhere are seen here.
        _cfg = config
    End Sub
#End Region

#Region " Event Handlers "

#Region " Key Handlers "
    ''' <summary>
    ''' Handle all keydown events for the form/screen
    ''' </summary>
    ''' <param name="e">Keyboard event args.</param>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The ElseIf chain means each key press triggers at most one action, and plain function
        ' keys are tested before the Alt combinations.
        Try
            '
            With _cfg

                'Tab
                If e.KeyCode = Keys.F7 Then
                    ' F7 moves focus forward from the active control, standing in for Tab.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl)

                    'Shift+Tab
                ElseIf e.KeyCode = Keys.F8 Then
                    ' The True argument reverses the direction, so F8 behaves like Shift+Tab.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    'F12
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 only highlights the Save button and does not save; Alt+S is what saves.
                    _cfg.Fields.MainSaveButton.Highlight()

                    'Alt+S
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' The shortcut saves only when the button's combined permission is Enabled, so
                    ' it cannot get around the Save gating set by the permission methods below.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        ' Nothing is passed for sender and e because MainSaveButton_Click does not
                        ' read either of them.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If


                    'F11
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()

                    'Alt+C
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        ' Cancel by shortcut closes the dialog straight away, with no check on
                        ' unsaved changes.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If
            End With
        Catch sde As ScreenDataException
            ' A ScreenDataException brings its own parameter text and user-facing message, so they
            ' are passed on to the abort.
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' The Finally block tests the abort flag on _cfg rather than whether this call failed,
            ' so a flag already set elsewhere is reported here too.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region

#Region " Fields "

    ''' <summary>
    ''' The expense type list depends on the category: the current type selection is cleared first,
    ''' so a type from the previous category can never stay selected.
    ''' </summary>
    Public Sub ExpenseCategoryID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields


                'Initialise
                .ExpenseTypeIDComboBox.SelectedValue = Nothing

                'Has value
                If .ExpenseCategoryID.HasValue Then
                    .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    'Setup the items
                    SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType.Get(Nothing, .ExpenseCategoryID, False, Nothing)
                    ' A failed lookup raises a ScreenDataException, which the Catch below turns
                    ' into an abort of the screen.
                    If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM, False, False)
                    End If
                    ' Events are suppressed while the combo is repopulated, so its
                    ' SelectedValueChanged logic does not run against a half-built list.
                    WFSV.IsSuppressEvents = True
                    ' Items are bound with EXPENSETYPEID as the value and EXPENSETYPENAME as the
                    ' displayed text.
                    .ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, ExpenseType.Fields.EXPENSETYPEID, ExpenseType.Fields.EXPENSETYPENAME)
                    WFSV.IsSuppressEvents = False

                    'No value
                Else
                    ' With no category chosen, the type combo is disabled through its dependency
                    ' permission layer.
                    .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                End If
            End With
        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores whether the chosen tax return is final, which GetState later reads to lock fields.
    ''' This handler does not call RefreshState itself, so the lock takes effect the next time
    ''' RefreshState runs.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                '###RECALC
                If .TaxReturnID.HasValue Then
                    'implement a field value

                    'Has value
                    .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                Else
                    'implement dependent values
                    .TaxReturnStatusID_IsFinal = False
                End If

            End With
        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A currency change marks the record dirty and re-evaluates Save, so Save turns on as soon as
    ''' every required value is present.
    ''' </summary>
    Public Sub CurrencyIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                'mark dirty
                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

            End With
        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Typing an amount follows the same dirty-and-refresh path, so clearing the amount again makes
    ''' Main_IsValid fail and Save drops back to ReadOnly.
    ''' </summary>
    Public Sub ExpenseAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                'mark dirty
                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

            End With
        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Editing the other-expense text can complete the conditional requirement in Main_IsValid,
    ''' which is why permissions are refreshed on every change.
    ''' </summary>
    Public Sub OtherExpenseTextTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                'mark dirty
                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

            End With
        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region " ComboBox "

    Public Sub ExpenseTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Between them, the two reset blocks clear OtherExpenseText whether or not a type is
            ' selected, so every type change wipes it. IsOther then becomes False for no
            ' selection, or else the ISOTHER value looked up for the selected type. It has to be
            ' set before the label update and the permission refresh below, because both of them
            ' read it.
            With _cfg.Fields
                '###RECALC
                If .ExpenseTypeIDComboBox.SelectedValue Is Nothing Then
                    'reset
                    .OtherExpenseTextTextBox.Value = Nothing
                Else
                    'do nothing
                End If

                '###RECALC
                If .ExpenseTypeIDComboBox.SelectedValue Is Nothing Then
                    'do nothing
                Else
                    'reset
                    .OtherExpenseTextTextBox.Value = Nothing
                End If

                '###RECALC
                If .ExpenseTypeIDComboBox.SelectedValue Is Nothing Then
                    'implement dependent values
                    .IsOther = False
                Else
                    'implement a field value

                    'Has value
                    .IsOther = RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue, Nothing, False, Nothing).GetSingleValue(Of Boolean)(ExpenseType.Fields.ISOTHER, True)
                End If

                'SILENT: Override with a condition
                Me.IsOther_TextChanged(sender, e)

                'mark dirty
                _cfg.DataBinder.IsDirty = True

                ' This runs after IsOther is set, so validation sees the new requirement. For
                ' example, picking a type whose ISOTHER is True leaves the text cleared,
                ' Main_IsValid returns False, and Save becomes ReadOnly.
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                ' State is refreshed last, so the OtherExpenseText lock follows the newly selected
                ' type's data row.
                RefreshState()

            End With
        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub IsOther_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Dependency Value Names
            '- OtherExpenseTextTextBox_Label.Caption

            With _cfg.Fields

                'Other value
                If If(.IsOther, False) = True Then
                    ' The trailing asterisk marks the description as required, matching the
                    ' IsOther check in Main_IsValid.
                    .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
                Else
                    ' A Nothing IsOther is treated as False by the If above, so the label shows no
                    ' asterisk.
                    .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
                End If

            End With
        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region
#End Region

#Region " Regions "

    ''' <summary>
    ''' Sets only the modal permission layer of the three buttons. This is separate from the state
    ''' layer that RefreshState writes, so the two methods do not overwrite each other.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            ' The dirty flag is read once, so every button decision below uses the same value.
            Dim dataAmended As Boolean = _cfg.DataBinder.IsDirty
            'Set the validated state
            Dim dataValidated As Boolean = True
            If Not Main_IsValid() Then
                dataValidated = False
            End If

            'Is dirty (amended) change callback
            If Not dataAmended = _Main_CapturedIsDirtyState Then
                ' Keeps the captured flag in step with the DataBinder after any change.
                _Main_CapturedIsDirtyState = dataAmended
            End If

            'Save Button - Is Dirty, Is Valid
            If dataAmended AndAlso dataValidated = True Then
                ' Save is enabled only when the record is both amended and valid.
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                ' Otherwise Save is ReadOnly, for example on a freshly loaded record with no
                ' edits, or on a dirty record that fails validation.
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If

            'Cancel Button - Is Dirty
            If dataAmended Then
                ' While there are unsaved edits the caption reads Cancel, with the ampersand
                ' marking C as the access key; otherwise the control's own caption is restored.
                .MainCancelButton.Caption = "&Cancel"
            Else
                .MainCancelButton.ResetCaption()
            End If
            ' Cancel is always enabled at this layer, whatever the dirty or valid state.
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            'Delete Button
            If .TaxExpenseID.HasValue Then
                ' Delete is offered only for a record that already has a TaxExpenseID; a new,
                ' unsaved record leaves it ReadOnly.
                .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If

        End With

    End Sub

    ''' <summary>
    ''' Tests the required values in order and returns False at the first one that is missing, so
    ''' the result is True only when all of them are present.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            'Required: ExpenseCategoryID 
            If Not .ExpenseCategoryID.HasValue Then
                Return False
            End If


            'Required: TaxReturnID 
            If Not .TaxReturnID.HasValue Then
                Return False
            End If


            'Required: CurrencyIDComboBox.SelectedValue 
            If Not .CurrencyIDComboBox.SelectedValue.HasValue Then
                Return False
            End If


            'Required: ExpenseAmtTextBox.Value
            If .ExpenseAmtTextBox.Value Is Nothing Then
                Return False
            End If


            'Required: OtherExpenseTextTextBox.Value
            If If(.IsOther, False) = True AndAlso .OtherExpenseTextTextBox.Value Is Nothing Then
                ' The description is required only when IsOther is True. If IsOther is False or
                ' Nothing, the text may be empty and the record can still be valid.
                Return False
            End If


            'Required: ExpenseTypeIDComboBox.SelectedValue 
            If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then
                Return False
            End If

            'valid
            Return True

        End With
    End Function


#End Region

#Region " Methods "
    ''' <summary>
    ''' Determine the state
    ''' </summary>
    ''' <returns>State</returns>
    Protected Function GetState() As State
        ' The arguments are positional and must follow the State constructor: not yet saved,
        ' editing an existing record, selected type is not an Other type, and tax return is final.
        ' OrElse skips reading SelectedDataRow when nothing is selected, and in that case the type
        ' counts as not Other.
        With _cfg.Fields
            'State definition conditions
            Return New State( _
            Not .TaxExpenseID.HasValue _
            , .TaxExpenseID.HasValue _
            , Not .ExpenseTypeIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(Of Boolean)(.ExpenseTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ExpenseType.Fields.ISOTHER), True) _
            , GeneralHelpers.ExactMatch(Of Boolean)(.TaxReturnStatusID_IsFinal, True) _
            )
        End With
    End Function
    ''' <summary>
    ''' Refresh state to apply logic permissions and set the current logic state
    ''' </summary>
    Public Sub RefreshState()
        Try


            ' ResetState clears each control's previous state layer first, so a condition that no
            ' longer holds cannot leave a control locked. Each later condition can only set
            ' Disabled, so several conditions on one control combine as an OR. For example,
            ' editing an existing expense on a return that is not final disables only the type
            ' combo and the description.
            With _cfg.Fields
                'determine state
                _currentState = GetState()

                'reset permissions using states and merge with logic permissions
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .CurrencyIDComboBox.ControlPermissions.ResetState()
                .ExpenseAmtTextBox.ControlPermissions.ResetState()
                .OtherExpenseTextTextBox.ControlPermissions.ResetState()
                .ExpenseTypeIDComboBox.ControlPermissions.ResetState()

                ' A final tax return locks currency, amount, type and description together.
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .ExpenseAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.Edit Then
                    .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.Edit Then
                    .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.ExpenseTypeID_IsNotOther Then
                    .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                'Disable READ ONLY 
                If _currentState.TaxReturnStatusID_IsFinal Then
                    ' On a final return Save and Delete are also disabled at the state layer, so
                    ' the record cannot be changed or removed.
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                'apply permissions
                .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                .ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
                .OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
                .ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()

                ' The buttons are applied after all conditions have been set. MainCancelButton is
                ' never reset or disabled here, so a final record can still be closed.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch sde As ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region

#Region " Control Click Methods "
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        'set return value
        Dim returnvalue As Boolean = True

        'to mitigate against an enter key trapping after the form is closed
        With _cfg.Fields
            ' Save runs only when its combined permission is Enabled, whichever way it was
            ' invoked.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                'pre-save: validate and warn
                If _cfg.DataBinder.Main_PreSave() Then

                    ' Main_Save runs only if Main_PreSave returned True. Because returnvalue never
                    ' changes from True, both blocks below depend only on saveResult.
                    Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()
                    If saveResult And returnvalue Then
                        ' With close-on-save, success just sets an OK dialog result and Close is
                        ' not called here.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                            'Gen do NOT close the form

                        Else
                            ' If the screen neither closes nor resets, it is re-initialised with
                            ' the saved record's TaxExpenseID, so it reloads that record in edit
                            ' mode.
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.TaxExpenseID = .TaxExpenseID
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                    ' This runs even after the close-on-save branch, so with both IsCloseOnSave
                    ' and IsResetOnSave set, the result is OK and the screen is also refreshed.
                    If saveResult And returnvalue Then
                        ' Reset-on-save re-initialises without carrying the TaxExpenseID forward,
                        ' unlike the branch above.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If

            End If
        End With
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' The Cancel result is set and the dialog closed straight away, so any unsaved edits
            ' are discarded without a prompt.
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Nothing happens unless the user answers Yes. If the DataBinder's Delete returns False,
        ' the dialog stays open and no result is set.
        With _cfg.Fields
            'confirm
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = System.Windows.Forms.DialogResult.Yes Then
                'call delete method in the DataBinder
                If _cfg.DataBinder.Delete() Then

                    'accepted
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                End If

            End If
        End With
    End Sub
#End Region

End Class
End Namespace
