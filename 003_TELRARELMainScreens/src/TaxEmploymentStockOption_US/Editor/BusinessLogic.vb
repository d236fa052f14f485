' Runs an editor dialog for one employment stock option entry on a tax return. It reacts to field
' edits, derives flags from the chosen compensation type and the tax return's final status, and
' turns those into which controls are editable and whether save, cancel and delete are offered.
' Edit handlers mark the shared data binder dirty and call Main_RefreshControlPermissions, which
' consults Main_IsValid. Compensation type changes also call RefreshState, which builds a State
' snapshot through GetState and applies read-only rules. Most handlers send exceptions to the
' configuration's abort-and-close flag and report them through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.ComponentModel

Namespace TaxEmploymentStockOption_US.Editor
    Public Class BusinessLogic
        ''' <summary>
        ''' Shared screen configuration: every method reaches the field controls, data binder,
        ''' dialog form and spawn parameters through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot built by RefreshState; it stays Nothing until RefreshState first runs.
        ''' </summary>
        Private _currentState As BusinessLogic.State
        ''' <summary>
        ''' Copy of the data binder's dirty flag as last seen by Main_RefreshControlPermissions, the
        ''' only place in this class that writes it.
        ''' </summary>
        Private m_isDirty As Boolean

        ''' <summary>
        ''' Exposes the last snapshot, so callers must allow for Nothing before the first
        ''' RefreshState.
        ''' </summary>
        Friend ReadOnly Property CurrentState As BusinessLogic.State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try
                With _cfg

                    ' F7 moves focus to the previous control and F8 to the next, relative to the
                    ' active control, via the forward flag passed to SelectNextControl.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) : Exit Sub
                    End If
                    If e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) : Exit Sub
                    End If
                    ' F12 and F11 only highlight their buttons; Alt+S and Alt+C below actually run
                    ' the save and cancel handlers.
                    If e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight() : Exit Sub
                    End If
                    ' VB evaluates = before And, so this reads as e.Alt And (KeyCode = S); without
                    ' editor permission the key is still consumed by Exit Sub and nothing happens.
                    If e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editor Then
                            ' The save handler has no Try of its own, so anything it throws from
                            ' here is caught by this method's Catch blocks.
                            .Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight() : Exit Sub
                    End If
                    If e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editor Then
                            ' Cancel closes the dialog straight away, whether or not there are
                            ' unsaved changes.
                            .Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex1 As ScreenDataException
                ' ScreenDataException carries parameter text and a user-facing message, which are
                ' passed on; any other exception goes through the shorter overload.
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This tests the flag, not whether this call threw, so a flag already set before
                ' this handler ran also triggers the report.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    ' The final-status flag is re-read from the tax return record whenever the ID
                    ' changes; with no ID it is False, so GetState will not lock fields on its
                    ' account.
                    If .TaxReturnID.HasValue Then
                        .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                    Else
                        .TaxReturnStatusID_IsFinal = False
                    End If
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' The order matters: both type flags must be set before the caption handlers, Main_IsValid
        ''' and GetState read them.
        ''' </summary>
        Public Sub CompensationTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    ' Taken together these four lines clear both the exercise date and the other
                    ' description on every selection change, whether a type is now selected or
                    ' not.
                    If Not .CompensationTypeIDComboBox.SelectedValue.HasValue Then .ExerciseDateDatePicker.Value = Nothing
                    If .CompensationTypeIDComboBox.SelectedValue.HasValue Then .ExerciseDateDatePicker.Value = Nothing
                    If Not .CompensationTypeIDComboBox.SelectedValue.HasValue Then .OtherCompensationTypeNameTextBox.Value = Nothing
                    If .CompensationTypeIDComboBox.SelectedValue.HasValue Then .OtherCompensationTypeNameTextBox.Value = Nothing
                    ' The flag comes from the CompensationType record for the selected ID; with
                    ' nothing selected both flags fall back to False.
                    If .CompensationTypeIDComboBox.SelectedValue.HasValue Then
                        .IsNotRestrictedStockUnits = RENNONOR.DataLayer.CompensationType.Get(.CompensationTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(CompensationType.Fields.ISNOTRESTRICTEDSTOCKUNITS, True)
                    Else
                        .IsNotRestrictedStockUnits = False
                    End If
                    ' Called directly rather than through an event so the required-field asterisk
                    ' follows the flag at once.
                    IsNotRestrictedStockUnits_TextChanged(sender, e)
                    If .CompensationTypeIDComboBox.SelectedValue.HasValue Then
                        .IsOther = RENNONOR.DataLayer.CompensationType.Get(.CompensationTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(CompensationType.Fields.ISOTHER, True)
                    Else
                        .IsOther = False
                    End If
                    IsOther_TextChanged(sender, e)
                    ' Marking dirty before refreshing permissions lets save become available as
                    ' soon as the new selection makes the form valid.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                    RefreshState()
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub EmployerNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    ' Dirty is set on any text event without comparing old and new values, so
                    ' retyping the same text still enables save when the form is valid.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub ExerciseDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    ' Like the other plain field handlers, this does not call RefreshState; only a
                    ' compensation type change re-evaluates which controls are read-only.
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub ExercisePriceTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub GrantDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub GrantPriceTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub NoOfSharesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub OtherCompensationTypeNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub VestDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub IsNotRestrictedStockUnits_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    ' The asterisk mirrors Main_IsValid: for example, a type whose
                    ' IsNotRestrictedStockUnits flag is True shows "Exercise Date: *", and saving
                    ' then needs an exercise date.
                    If .IsNotRestrictedStockUnits Then
                        .ExerciseDateDatePicker_Label.Caption = "Exercise Date: *"
                    Else
                        .ExerciseDateDatePicker_Label.Caption = "Exercise Date: "
                    End If
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub IsOther_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    ' Same pairing for the other description: IsOther True makes the caption
                    ' required and Main_IsValid rejects an empty description.
                    If .IsOther Then
                        .OtherCompensationTypeNameTextBox_Label.Caption = "Other Description: *"
                    Else
                        .OtherCompensationTypeNameTextBox_Label.Caption = "Other Description: "
                    End If
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Sets only the modal layer of the button permissions; the state layer is set separately
        ''' in RefreshState.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim validateState As Boolean = True
                If Not Main_IsValid() Then validateState = False
                If isDirty <> m_isDirty Then m_isDirty = isDirty
                ' Example: dirty but with no grant date gives validateState False, so save is
                ' turned Off until the date is entered.
                If isDirty AndAlso validateState Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editor
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Off
                End If

                ' With no pending changes the cancel button returns to its default caption; once
                ' dirty it reads "&Cancel", so Alt+C is its mnemonic.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is always enabled at the modal level, so the dialog can be left in any
                ' state.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editor

                ' Delete is offered only once the record has an ID, that is, after it has been
                ' saved.
                If .TaxEmploymentStockOptionID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Editor
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Off
                End If
            End With
        End Sub
        ''' <summary>
        ''' Checks the required fields in order and returns False at the first one missing; text
        ''' boxes are tested only for Nothing, date pickers and IDs for HasValue.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields
                If Not .TaxReturnID.HasValue Then Return False
                If Not .CompensationTypeIDComboBox.SelectedValue.HasValue Then Return False
                If .EmployerNameTextBox.Value Is Nothing Then Return False
                ' Exercise date and other description are required only when their type flags are
                ' set, matching the asterisks set by the caption handlers.
                If .IsNotRestrictedStockUnits AndAlso Not .ExerciseDateDatePicker.Value.HasValue Then Return False
                If .ExercisePriceTextBox.Value Is Nothing Then Return False
                If Not .GrantDateDatePicker.Value.HasValue Then Return False
                If .GrantPriceTextBox.Value Is Nothing Then Return False
                If .NoOfSharesTextBox.Value Is Nothing Then Return False
                If .IsOther AndAlso .OtherCompensationTypeNameTextBox.Value Is Nothing Then Return False
                If Not .VestDateDatePicker.Value.HasValue Then Return False
                Return True
            End With
        End Function

        ''' <summary>
        ''' Immutable snapshot of the conditions RefreshState uses to decide read-only controls; as
        ''' built by GetState, the two ID flags are always opposites.
        ''' </summary>
        Public Class State
            Public Sub New(ByVal taxEmploymentStockOptionID_IsNothing As Boolean _
                           , ByVal compensationTypeID_IsNotOther As Boolean _
                           , ByVal compensationTypeID_IsRestrictedStockUnits As Boolean _
                           , ByVal taxEmploymentStockOptionID_IsSomething As Boolean _
                           , ByVal taxReturnStatusID_IsFinal As Boolean _
                           )

                Me.TaxEmploymentStockOptionID_IsNothing = taxEmploymentStockOptionID_IsNothing
                Me.CompensationTypeID_IsNotOther = compensationTypeID_IsNotOther
                Me.CompensationTypeID_IsRestrictedStockUnits = compensationTypeID_IsRestrictedStockUnits
                Me.TaxEmploymentStockOptionID_IsSomething = taxEmploymentStockOptionID_IsSomething
                Me.TaxReturnStatusID_IsFinal = taxReturnStatusID_IsFinal
            End Sub


            Public ReadOnly TaxEmploymentStockOptionID_IsNothing As Boolean
            Public ReadOnly CompensationTypeID_IsNotOther As Boolean
            Public ReadOnly CompensationTypeID_IsRestrictedStockUnits As Boolean
            Public ReadOnly TaxEmploymentStockOptionID_IsSomething As Boolean
            Public ReadOnly TaxReturnStatusID_IsFinal As Boolean


        End Class

        ''' <summary>
        ''' Type flags are read from the combo's selected data row, not from a database lookup, and
        ''' restricted stock units come from the ISRESTRICTEDSTOCKUNITS column. With nothing
        ''' selected, both IsNotOther and IsRestrictedStockUnits are True, so the exercise date and
        ''' other description are both locked until a type is chosen.
        ''' </summary>
        Protected Function GetState() As BusinessLogic.State
            With _cfg.Fields
                Return New BusinessLogic.State(
                          taxEmploymentStockOptionID_IsNothing:=Not .TaxEmploymentStockOptionID.HasValue _
                        , compensationTypeID_IsNotOther:=Not .CompensationTypeIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.CompensationTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(CompensationType.Fields.ISOTHER), True) _
                        , compensationTypeID_IsRestrictedStockUnits:=Not .CompensationTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.CompensationTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(CompensationType.Fields.ISRESTRICTEDSTOCKUNITS), True) _
                        , taxEmploymentStockOptionID_IsSomething:=.TaxEmploymentStockOptionID.HasValue _
                        , taxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
                    )
            End With
        End Function

        ''' <summary>
        ''' Order is required: permissions are reset first so Viewer flags from an earlier state do
        ''' not linger, then the state rules are set, and only then applied to the controls.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .CompensationTypeIDComboBox.ControlPermissions.ResetState()
                    .EmployerNameTextBox.ControlPermissions.ResetState()
                    .ExerciseDateDatePicker.ControlPermissions.ResetState()
                    .ExercisePriceTextBox.ControlPermissions.ResetState()
                    .GrantDateDatePicker.ControlPermissions.ResetState()
                    .GrantPriceTextBox.ControlPermissions.ResetState()
                    .NoOfSharesTextBox.ControlPermissions.ResetState()
                    .OtherCompensationTypeNameTextBox.ControlPermissions.ResetState()
                    .VestDateDatePicker.ControlPermissions.ResetState()

                    ' A final tax return turns every data field into Viewer; the type flags lock
                    ' only the exercise date or the other description. Example: a non-final return
                    ' with an "other" type that is not restricted stock units leaves every field
                    ' editable.
                    If _currentState.TaxReturnStatusID_IsFinal Then .CompensationTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.TaxReturnStatusID_IsFinal Then .EmployerNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.CompensationTypeID_IsRestrictedStockUnits Then .ExerciseDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.TaxReturnStatusID_IsFinal Then .ExerciseDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.TaxReturnStatusID_IsFinal Then .ExercisePriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.TaxReturnStatusID_IsFinal Then .GrantDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.TaxReturnStatusID_IsFinal Then .GrantPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.TaxReturnStatusID_IsFinal Then .NoOfSharesTextBox.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.CompensationTypeID_IsNotOther Then .OtherCompensationTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.TaxReturnStatusID_IsFinal Then .OtherCompensationTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    If _currentState.TaxReturnStatusID_IsFinal Then .VestDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    ' Save and delete also become Viewer on a final return, on top of the modal
                    ' setting from Main_RefreshControlPermissions.
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Viewer
                        .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Viewer
                    End If

                    ' The cancel button is never reset or applied here, so the state rules never
                    ' restrict it.
                    .CompensationTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .EmployerNameTextBox.ControlPermissions.ApplyPermissionType()
                    .ExerciseDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .ExercisePriceTextBox.ControlPermissions.ApplyPermissionType()
                    .GrantDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .GrantPriceTextBox.ControlPermissions.ApplyPermissionType()
                    .NoOfSharesTextBox.ControlPermissions.ApplyPermissionType()
                    .OtherCompensationTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                    .VestDateDatePicker.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region "UI Event Handlers"

        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim allowSave As Boolean = True

            With _cfg.Fields
                ' The permission is re-checked here because Alt+S and the button both reach this
                ' method.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editor Then
                    ' A False from Main_PreSave stops the save with no further action in this
                    ' method.
                    If _cfg.DataBinder.Main_PreSave Then
                        Dim saveSuccess As Boolean = _cfg.DataBinder.Main_Save
                        If saveSuccess And allowSave Then
                            ' Close-on-save ends the dialog with OK; otherwise, unless
                            ' reset-on-save is set, the screen is reloaded for the record just
                            ' saved.
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            ElseIf Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                ' Copying the current ID into the spawn parameters makes the
                                ' refresh reopen this record rather than start a blank one.
                                _cfg.SpawnParameters.TaxEmploymentStockOptionID = .TaxEmploymentStockOptionID
                                _cfg.Refresh()
                            End If
                        End If
                        ' Reset-on-save refreshes without copying the ID; if close-on-save is also
                        ' set, both the OK result and this refresh happen.
                        If (saveSuccess And allowSave) AndAlso _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False : _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                ' Sets Cancel and closes without checking the dirty flag, so unsaved edits are
                ' dropped.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                ' The record is deleted only after a Yes answer and a True return from the data
                ' binder's Delete.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    If _cfg.DataBinder.Delete Then
                        ' Unlike cancel, this path only sets DialogResult and does not call Close
                        ' itself.
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub

#End Region

    End Class
End Namespace
