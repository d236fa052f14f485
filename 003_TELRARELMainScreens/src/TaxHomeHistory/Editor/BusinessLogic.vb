' Drives a single-record editor screen by turning keystrokes, field edits and button clicks into
' control permissions and data-binder calls. Edit handlers mark the data binder dirty and call
' Main_RefreshControlPermissions, which enables Save only when the data is dirty and Main_IsValid
' passes. RefreshState takes a State snapshot from GetState, then resets, sets and applies
' state-level permissions on the editable controls and the Save and Delete buttons. Handlers
' wrapped in Try send any exception to the configuration's abort-and-close path and then, if that
' flag is set, to MainForm.ScreenCriticalError. Save and delete outcomes reach the caller through
' the dialog form's DialogResult.
Imports System.Security.Permissions
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxHomeHistory.Editor

    ''' <summary>
    ''' Works only through the configuration passed to the constructor, and keeps the last State
    ''' computed by RefreshState.
    ''' </summary>
    Public Class BusinessLogic

#Region "Private Members"

        ''' <summary>
        ''' Gives access to the screen's fields, data binder, dialog form and spawn parameters;
        ''' assigned once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only RefreshState assigns this, so it reflects the field flags as they were at the last
        ''' refresh.
        ''' </summary>
        Private _currentState As State

#End Region
#Region "Properties"

        ''' <summary>
        ''' Exposes the last snapshot read-only, so only RefreshState can replace it.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region
#Region "New"

        Public Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

#End Region
#Region "Private Methods Main"

        ''' <summary>
        ''' F7 and F8 differ only in the Boolean passed to SelectNextControl from the active
        ''' control, and F12 and F11 just highlight Save and Cancel. Alt+S and Alt+C run the
        ''' matching click handler only when that button's current permission is Enabled. The button
        ''' is selected first so focus is on it when the handler runs, as with a mouse click.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Passing Nothing is enough because MainSaveButton_Click reads neither
                            ' argument and rechecks the permission itself.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With

            Catch ex As ScreenDataException
                ' ScreenDataException carries extra parameter text and a user message that are
                ' passed on; any other exception uses the shorter overload. The Finally block then
                ' runs after either catch.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region
#Region "Main Grid - Events"
        ''' <summary>
        ''' Copies two flags from the selected tax return onto Fields for GetState to read; with no
        ''' TaxReturnID both fall back to False. It neither marks the data dirty nor refreshes
        ''' permissions, so controls change only on the next RefreshState.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(
            ByVal sender As System.Object,
            ByVal e As System.EventArgs
        )

            Try

                With _cfg.Fields

                    If .TaxReturnID.HasValue Then
                        ' InclSpouse_IsNo also feeds CustomMethods.PostInitialise, which presets
                        ' TSJTypeIDComboBox to 1 on a new record when this flag is True.
                        .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                    Else
                        .InclSpouse_IsNo = False
                    End If
                    If .TaxReturnID.HasValue Then
                        .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                    Else
                        .TaxReturnStatusID_IsFinal = False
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

        ''' <summary>
        ''' Any new country value counts as an edit. The refresh then enables Save as soon as the
        ''' other required fields are also filled.
        ''' </summary>
        Public Sub CountryIDComboBox_SelectedValueChanged(
            ByVal sender As System.Object,
            ByVal e As System.EventArgs
        )

            Try

                With _cfg.Fields

                    'Handle the change in data.
                    _cfg.DataBinder.IsDirty = True

                    'Refresh the permissions applied to the controls.
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)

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
        ''' Same dirty-and-refresh pattern as the country handler, so a start-date edit can enable
        ''' Save.
        ''' </summary>
        Public Sub StartDateDatePicker_ValueChanged(
            ByVal sender As System.Object,
            ByVal e As System.EventArgs
        )

            Try

                With _cfg.Fields

                    'Handle the change in data.
                    _cfg.DataBinder.IsDirty = True

                    'Refresh the permissions applied to the controls.
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)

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
        ''' Same dirty-and-refresh pattern as the country handler, for the TSJ type selection.
        ''' </summary>
        Public Sub TSJTypeIDComboBox_SelectedValueChanged(
            ByVal sender As System.Object,
            ByVal e As System.EventArgs
        )

            Try

                With _cfg.Fields

                    'Handle the change in data.
                    _cfg.DataBinder.IsDirty = True

                    'Refresh the permissions applied to the controls.
                    Main_RefreshControlPermissions(UserInteractionType.DataChanged)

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
#Region "Main - Control Methods"

        ''' <summary>
        ''' Called by either the state possibly changing or something being done by the user.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)

            Static _isDirty As Boolean

            With _cfg.Fields

                'Save button
                Dim saveDataEnabled As Boolean = _cfg.DataBinder.IsDirty
                ' Starts True; only a failed Main_IsValid can clear it.
                Dim saveDataValid As Boolean = True

                If Main_IsValid() = False Then saveDataValid = False

                'Perform only if the state has changed.
                If saveDataEnabled <> _isDirty Then
                    _isDirty = saveDataEnabled
                End If

                ' Example: the data is dirty but no start date is picked, so Main_IsValid returns
                ' False and Save is Disabled. With all four required values set and the data
                ' dirty, Save becomes Enabled.
                If saveDataEnabled AndAlso saveDataValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Cancel button - enabled when saveDataEnabled regardless of if the data is valid.
                If Not saveDataEnabled Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
                ' The caption is reset when nothing has changed and set to "&Cancel" once the data
                ' is dirty; that mnemonic matches the Alt+C path in KeyDown. Cancel stays Enabled
                ' at the modal level either way.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                'Delete button
                If .TaxHomeHistoryID.HasValue Then
                    ' Only a record that already has an ID can be deleted; a new, unsaved record
                    ' leaves Delete Disabled.
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
            End With

        End Sub

        ''' <summary>
        ''' Checks that we can save the primary record.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            ' Requires a tax return, a country, a start date and a TSJ type, and returns False at
            ' the first missing one.
            With _cfg.Fields

                'Check that there are no changes on not nullable fields that are null.
                If .TaxReturnID.HasValue = False Then Return False
                If .CountryIDComboBox.SelectedValue.HasValue = False Then Return False
                ' The cast reaches the library picker's Value, which exposes HasValue, so an empty
                ' date can be detected.
                If CType(.StartDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value.HasValue = False Then Return False
                If .TSJTypeIDComboBox.SelectedValue.HasValue = False Then Return False
            End With

            'All ok.
            Return True

        End Function
#End Region
#Region "State"
        ''' <summary>
        ''' Gets the state of the screen and any associated controls.
        ''' </summary>
        Protected Function GetState() As State

            ' The State arguments are, in order: no TaxHomeHistoryID (new record), has one
            ' (existing record), then the proforma, spouse and final-status flags. Each of those
            ' three flags is True only where ExactMatch against True holds.
            With _cfg.Fields

                'Return the computed state.
                Return New State(.TaxHomeHistoryID.HasValue = False,
                                 .TaxHomeHistoryID.HasValue,
                                 GeneralHelpers.ExactMatch(.HasProformaData, True),
                                 GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True),
                                 GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
                    )
            End With

        End Function

        ''' <summary>
        ''' Refreshes the state of the business logic and checks that the state applied to the controls is correct. Should not allow incorrectly permitted states to be set.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' The snapshot is taken before any permission change, so every rule below
                    ' reads the same set of flags.
                    _currentState = GetState()

                    'Reset state.
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Each rule below only assigns when its flag is True. These resets are what
                    ' let a control return to its default after a flag turns False.
                    .MainDeleteButton.ControlPermissions.ResetState()

                    'Main Controls
                    .CountryIDComboBox.ControlPermissions.ResetState()
                    .StartDateDatePicker.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox_Label.ControlPermissions.ResetState()


                    'Apply permission.
                    If _currentState.HasProformaData Then .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.TaxReturnStatusID_IsFinal Then .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.HasProformaData Then .StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.TaxReturnStatusID_IsFinal Then .StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.HasProformaData Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    ' Rules run in order and a later assignment overwrites an earlier one.
                    ' Example: with InclSpouse_IsNo and TaxReturnStatusID_IsFinal both True, the
                    ' TSJ combo is set to Disabled here and then Hidden two lines down, so it ends
                    ' Hidden while its label stays Disabled.
                    If _currentState.InclSpouse_IsNo Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.InclSpouse_IsNo Then .TSJTypeIDComboBox_Label.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.HasProformaData Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.HasProformaData Then .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    'Apply permission
                    .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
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
#Region "Control Events"

        Public Sub MainSaveButton_Click(
            ByVal sender As System.Object,
            ByVal e As System.EventArgs
        )

            ' The save path is permission check, Main_PreSave gate, Main_Save, then one of three
            ' follow-ups chosen by the configuration flags.
            Dim success As Boolean = True
            With _cfg.Fields

                'Check permissions
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

                'Check for a valid state.
                If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub

                'Save
                Dim saveSuccess As Boolean = _cfg.DataBinder.Main_Save()

                'Close if this is not a on screen form.
                If saveSuccess And success Then
                    ' IsCloseOnSave ends the dialog with OK. Otherwise, without IsResetOnSave, the
                    ' screen reloads the same record. With IsResetOnSave, the block below
                    ' re-initialises it.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        'Refresh spawn parameters and refresh the screen
                        _cfg.IsInitialised = False
                        ' Copies the current TaxHomeHistoryID into the spawn parameters so that
                        ' Refresh loads that record. IsInitialised is cleared before each Refresh
                        ' call in this handler.
                        _cfg.SpawnParameters.TaxHomeHistoryID = .TaxHomeHistoryID
                        _cfg.Refresh()
                    End If
                End If

                'Reset the screen.
                If (saveSuccess And success) AndAlso _cfg.IsResetOnSave Then
                    ' This check is separate from the one above, so when IsCloseOnSave and
                    ' IsResetOnSave are both True, the dialog result is set to OK and the screen
                    ' is also refreshed.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With


        End Sub

        Public Sub CancelButton_Click(
            ByVal sender As System.Object,
            ByVal e As System.EventArgs
        )

            With _cfg.Fields

                ' Closes without consulting IsDirty, so unsaved edits are discarded with no
                ' prompt.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

        Public Sub DeleteButton_Click(
            ByVal sender As System.Object,
            ByVal e As System.EventArgs
        )

            With _cfg.Fields

                ' Nothing happens unless the user answers Yes.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then

                    'Delete - delete returns success and a business deletion into the structure.
                    If _cfg.DataBinder.Delete() Then
                        ' DialogResult becomes OK only when the data binder reports a successful
                        ' delete; on failure the dialog stays as it was.
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If

                End If

            End With

        End Sub

#End Region
    End Class

End Namespace
