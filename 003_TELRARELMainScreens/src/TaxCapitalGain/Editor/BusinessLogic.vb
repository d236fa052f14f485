' Runs one editor screen for a single share-sale record, and holds its state through the shared
' `_cfg` configuration, which exposes the fields, the data binder and the dialog form. Each
' field-change handler sets `DataBinder.IsDirty` and then calls `Main_RefreshControlPermissions`,
' which enables Save only when the data is dirty and passes `Main_IsValid`. `RefreshState` works
' separately: it builds a `State` from the loaded tax-return flags and locks fields and buttons
' with state permissions. Save, cancel and delete set the dialog result or reinitialise and
' refresh the screen. Every handler sends failures to `SetAbortAndClose` and reports them in
' `Finally`.
Option Explicit On

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Structures


Namespace TaxCapitalGain.Editor
''' <summary>
''' Screen logic is bound to one `Configuration` for its whole life, and every member reads and
''' writes the screen only through `_cfg`.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Gives access to the controls (`Fields`), the data binder, the dialog form and the abort
    ''' flag; it is set once in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by `RefreshState`, so it stays Nothing until that method has run at least once.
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

#Region "Event Handlers"

    ''' <summary>
    ''' Universal event handler for the screen - deals with the function and cursor keys.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        ' Any exception is recorded on `_cfg` rather than rethrown, and the `Finally` block below
        ' shows the critical-error screen if the abort flag is set.
        Try
            With _cfg
                ' F7 and F8 move focus backwards and forwards from whatever control is active,
                ' using the configuration's own focus order.
                If e.KeyCode = Keys.F7 Then ' previous control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then ' next control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then ' save
                    ' F12 only highlights the Save button and does not save. Saving from the
                    ' keyboard goes through Alt+S, which acts only when the button's current
                    ' permission is Editable.
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) Then
                        .Fields.MainSaveButton.Select()
                        ' Sender and event args are passed as Nothing because the click handler
                        ' does not read them. `MainSaveButton_Click` checks the Editable
                        ' permission again itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then ' cancel
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) Then
                        .Fields.MainCancelButton.Select()
                        ' Alt+C closes the dialog with a Cancel result through
                        ' `CancelButton_Click`, but only while the Cancel button is editable.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With

        Catch ex As ScreenDataException
            ' A `ScreenDataException` brings its own message, parameter text and user-facing
            ' message to the abort record; any other exception passes only the exception object.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            ' Runs after a normal finish and after either catch, so the critical-error screen
            ' appears whenever `IsAbortAndClose` is set on the configuration.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' TaxReturnID Event Handler
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Each of the three values calls `TaxReturn_Simple.Get` separately for the same
                ' return. With no `TaxReturnID`, the two flags fall back to False and `VersionNo`
                ' to Nothing. These values feed `GetState`. This handler neither marks the data
                ' dirty nor refreshes permissions.
                .InclSpouse_IsNo = If(.TaxReturnID IsNot Nothing, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True), False)
                .TaxReturnStatusID_IsFinal = If(.TaxReturnID IsNot Nothing, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True), False)
                .VersionNo = If(.TaxReturnID IsNot Nothing, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO, True), CType(Nothing, Integer?))
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' CountryID Event Handler
    ''' </summary>
    Public Sub CountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Any edit marks the binder dirty before permissions are recomputed, because
                ' `Main_RefreshControlPermissions` reads `IsDirty` to decide whether Save is
                ' enabled.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' CurrencyID Event Handler
    ''' </summary>
    Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Same dirty-then-refresh sequence as the Country handler; calling the refresh
                ' without setting the flag first would leave Save disabled after an edit.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' PurchaseDate Event Handler
    ''' </summary>
    Public Sub PurchaseDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Date changes follow the same rule, so changing only a date is enough to enable
                ' Save once all required values are present.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' PurchasePrice Event Handler
    ''' </summary>
    Public Sub PurchasePriceTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' This handler fires on every text change, so validity and the Save permission are
                ' re-evaluated on each keystroke.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' SaleDate Event Handler
    ''' </summary>
    Public Sub SaleDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Same dirty-then-refresh sequence as the other field handlers.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' SalePrice Event Handler
    ''' </summary>
    Public Sub SalePriceTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Same dirty-then-refresh sequence, fired on every text change of the sale price.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' ShareName Event Handler
    ''' </summary>
    Public Sub ShareNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Same dirty-then-refresh sequence, fired on every text change of the share name.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' ShareQty Event Handler
    ''' </summary>
    Public Sub ShareQtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Same dirty-then-refresh sequence, fired on every text change of the share
                ' quantity.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' TSJTypeID Event Handler
    ''' </summary>
    Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Same dirty-then-refresh sequence as the other combo boxes.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Sets only modal permissions. Save is editable when the binder is dirty and `Main_IsValid`
    ''' passes. Example: a record just loaded has IsDirty False, so Save is disabled and Cancel
    ''' keeps its default caption; after an edit with all ten required values present, Save becomes
    ''' editable and Cancel is captioned "&amp;Cancel". Delete follows only whether
    ''' `TaxCapitalGainID` is set.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Dim isInhibitClearErrors As Boolean
        Static dirtyInhibitClearErrors As Boolean
        With _cfg.Fields
            isInhibitClearErrors = _cfg.DataBinder.IsDirty

            Dim _auIsValid As Boolean = True
            If Not Main_IsValid() Then _auIsValid = False

            If Not isInhibitClearErrors = dirtyInhibitClearErrors Then dirtyInhibitClearErrors = isInhibitClearErrors

            If isInhibitClearErrors AndAlso _auIsValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If Not isInhibitClearErrors Then
                ' The caption depends on the dirty flag: the default caption is restored when
                ' nothing has changed, and "&Cancel" is shown once there are edits to discard.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is always made editable at the modal level, so the dialog can always be left.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

            ' Delete is possible only for a record that already has an ID; a new, unsaved record
            ' keeps Delete disabled.
            If .TaxCapitalGainID IsNot Nothing Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first missing value and True only when all ten are present. `Not x
    ''' IsNot Nothing` has the same meaning as `x Is Nothing`. Text boxes and date pickers are
    ''' checked through `Value` and combo boxes through `SelectedValue`.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .TaxReturnID IsNot Nothing Then Return False
            If Not .CountryIDComboBox.SelectedValue IsNot Nothing Then Return False
            If Not .CurrencyIDComboBox.SelectedValue IsNot Nothing Then Return False
            If Not .PurchaseDateDatePicker.Value IsNot Nothing Then Return False
            If .PurchasePriceTextBox.Value Is Nothing Then Return False
            If Not .SaleDateDatePicker.Value IsNot Nothing Then Return False
            If .SalePriceTextBox.Value Is Nothing Then Return False
            If .ShareNameTextBox.Value Is Nothing Then Return False
            If .ShareQtyTextBox.Value Is Nothing Then Return False
            If Not .TSJTypeIDComboBox.SelectedValue IsNot Nothing Then Return False
        End With

        Return True
    End Function


#Region " State "

    ''' <summary>
    ''' Builds a `State` from five values: new record (no ID), existing record (ID present), and
    ''' three exact matches, `InclSpouse_IsNo` against True, `TaxReturnStatusID_IsFinal` against
    ''' True, and `VersionNo` against 1. The argument order must match the `State` constructor.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Dim _state As State = New State(.TaxCapitalGainID Is Nothing, .TaxCapitalGainID IsNot Nothing, GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True), GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True), GeneralHelpers.ExactMatch(.VersionNo, 1))

            Return _state
        End With
    End Function

    ''' <summary>
    ''' Works in three phases: reset every listed control's state permission, set ReadOnly where the
    ''' new state requires it, then apply. Resetting first means that a lock from an earlier state,
    ''' such as a return that was final, does not carry over.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields
                _currentState = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()

                .CountryIDComboBox.ControlPermissions.ResetState()

                .CurrencyIDComboBox.ControlPermissions.ResetState()

                .PurchaseDateDatePicker.ControlPermissions.ResetState()

                .PurchasePriceTextBox.ControlPermissions.ResetState()

                .SaleDateDatePicker.ControlPermissions.ResetState()

                .SalePriceTextBox.ControlPermissions.ResetState()

                .ShareNameTextBox.ControlPermissions.ResetState()

                .ShareQtyTextBox.ControlPermissions.ResetState()

                .TSJTypeIDComboBox.ControlPermissions.ResetState()

                ' Field Permissions
                If _currentState.TaxReturnStatusID_IsFinal Then .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Country 
                If _currentState.TaxReturnStatusID_IsFinal Then .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Currency 
                If _currentState.TaxReturnStatusID_IsFinal Then .PurchaseDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Purchase Date 
                If _currentState.TaxReturnStatusID_IsFinal Then .PurchasePriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Purchase $ 
                If _currentState.TaxReturnStatusID_IsFinal Then .SaleDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Sale Date 
                If _currentState.TaxReturnStatusID_IsFinal Then .SalePriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Sale $ 
                If _currentState.TaxReturnStatusID_IsFinal Then .ShareNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Share Name 
                If _currentState.TaxReturnStatusID_IsFinal Then .ShareQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' No. Shares 
                ' Today's Sale is locked by any of three conditions. Each line can only set
                ' ReadOnly and never clears it, so the checks combine as OR. Example: with
                ' `VersionNo` 2, `InclSpouse_IsNo` False and a non-final return, the combo box
                ' keeps its reset permission.
                If _currentState.InclSpouse_IsNo Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Today's Sale 
                If _currentState.TaxReturnStatusID_IsFinal Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Today's Sale 
                If _currentState.VersionNoEquals1 Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly ' Today's Sale 

                ' Button Permissions
                If _currentState.TaxReturnStatusID_IsFinal Then
                    ' A final return also locks Save and Delete at the state level. Cancel is not
                    ' reset or locked here, so it stays usable.
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                ' Applies permissions only after every state permission has been set, so each
                ' control is updated once with its final combined value.
                .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                .PurchaseDateDatePicker.ControlPermissions.ApplyPermissionType()
                .PurchasePriceTextBox.ControlPermissions.ApplyPermissionType()
                .SaleDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SalePriceTextBox.ControlPermissions.ApplyPermissionType()
                .ShareNameTextBox.ControlPermissions.ApplyPermissionType()
                .ShareQtyTextBox.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, , , , , , )
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


#End Region

#Region "Dialog"

    ''' <summary>
    ''' Acts only while Save is editable and `Main_PreSave` succeeds. After a successful
    ''' `Main_Save`, one of two paths runs: close-on-save sets an OK result, or the screen is
    ''' reinitialised and refreshed. Without reset-on-save, the refresh is given the current record
    ''' ID; with reset-on-save, the second block refreshes without setting the ID. If both flags are
    ''' set, both the OK result and the refresh happen.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim isSuccess As Boolean = True

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then

                ' `Main_PreSave` works as a gate: when it returns False, nothing is saved and the
                ' screen is left as it is.
                If _cfg.DataBinder.Main_PreSave() Then

                    Dim main_SaveResult As Boolean = _cfg.DataBinder.Main_Save()

                    If main_SaveResult And isSuccess Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            ' The current `TaxCapitalGainID` goes into the spawn parameters before
                            ' `IsInitialised` is cleared and `Refresh` is called, so
                            ' reinitialisation starts from this record.
                            _cfg.SpawnParameters.TaxCapitalGainID = .TaxCapitalGainID
                            _cfg.Refresh()
                        End If
                    End If

                    If main_SaveResult And isSuccess AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            ' The result is set before closing so the caller sees Cancel. There is no dirty check,
            ' so unsaved edits are discarded without a prompt.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub


    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' `AndAlso` means `Delete` is called only after the user answers Yes. The dialog
            ' result becomes OK only when the delete reports success; otherwise the screen stays
            ' open.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes AndAlso _cfg.DataBinder.Delete() Then _cfg.DialogForm.DialogResult = DialogResult.OK
        End With
    End Sub

#End Region

End Class

End Namespace
