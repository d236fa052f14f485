' Drives an editor dialog for a single property improvement record, reacting to key presses, field
' edits and the Save, Cancel and Delete buttons. Each field handler marks the shared DataBinder
' dirty and then calls Main_RefreshControlPermissions, which uses Main_IsValid to decide whether
' Save is offered. RefreshState builds a State snapshot through GetState and applies state-level
' permissions to the other-improvement text box and the Save and Delete buttons. Every handler
' that catches errors records them with SetAbortAndClose, and its Finally block passes the
' configuration to MainForm.ScreenCriticalError once the abort flag is set. The Save, Cancel and
' Delete paths end the dialog by setting DialogForm.DialogResult.
Imports RalnoRo.WinForms.Security.SecuritySystemData
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers

Namespace TaxCapitalGainPropertyImprovement.Editor
    ''' <summary>
    ''' Holds no screen data of its own. All controls, the data binder and the dialog form are
    ''' reached through the configuration object passed to the constructor.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Shared screen configuration that every method goes through. It supplies Fields,
        ''' DataBinder, DialogForm, SpawnParameters and the abort-and-close flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot produced by GetState. Only RefreshState assigns it, so it stays Nothing
        ''' until RefreshState has run once.
        ''' </summary>
        Private _currentState As State
        Private m_PreviousDirtyStatus As Boolean

        ''' <summary>
        ''' Exposes the latest state snapshot within the assembly. It is refreshed only when
        ''' RefreshState runs, not on every field edit.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Keyboard shortcuts. F7 and F8 call SelectNextControl from the active control with False
        ''' and True respectively. F12 and F11 only highlight the Save and Cancel buttons. Alt+S and
        ''' Alt+C run the button handlers, but only when that button's current permission is
        ''' Enabled.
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
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Sender and event args are passed as Nothing because the click
                            ' handler never reads them. The handler checks the Save permission
                            ' again on its own.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own message, parameter text and user-facing
                ' message, which are forwarded. The general catch below passes Nothing for all
                ' three.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "KeyDown")
            Finally
                ' Runs whether or not an exception was caught. If this or any earlier step set the
                ' abort flag, the screen is escalated as a critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Looks up the property's short address whenever the property ID changes, or clears the
        ''' address when no ID is set. Unlike the other field handlers, this one neither marks the
        ''' form dirty nor refreshes permissions.
        ''' </summary>
        Public Sub TaxCapitalGainPropertyID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .TaxCapitalGainPropertyID.HasValue Then
                        ' Fetches the property row by ID and reads the PROPERTYSHORTADDRESS column
                        ' as a single string. Main_IsValid later requires this box to be
                        ' non-Nothing, so Save cannot be enabled until this lookup has filled it.
                        .PropertyShortAddressTextBox.Value = RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(.TaxCapitalGainPropertyID, Nothing, False, False, Nothing).GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxCapitalGainProperty_SimpleList.Fields.PROPERTYSHORTADDRESS, True)
                    Else
                        .PropertyShortAddressTextBox.Value = Nothing
                    End If
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "TaxCapitalGainPropertyID_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "TaxCapitalGainPropertyID_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Currency selection changed: flag the record as edited and re-evaluate the buttons.
        ''' </summary>
        Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim usedFields = _cfg.Fields
                ' IsDirty must be set before the refresh, because Main_RefreshControlPermissions
                ' reads it to decide whether Save is enabled and which Cancel caption is shown.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "CurrencyIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "CurrencyIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Amount edited: same dirty-then-refresh sequence as the other field handlers.
        ''' </summary>
        Public Sub ImprovementAmtTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                Dim usedFields = _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "ImprovementAmtTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "ImprovementAmtTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Date changed: marks the form dirty and re-evaluates Save, Cancel and Delete.
        ''' </summary>
        Public Sub ImprovementDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                Dim usedFields = _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "ImprovementDateDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "ImprovementDateDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Improvement type changed. It clears the free-text description, marks the form dirty,
        ''' refreshes button permissions and then recomputes state so the description box is enabled
        ''' or disabled for the new type.
        ''' </summary>
        Public Sub ImprovementTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim usedFields = _cfg.Fields
                ' Together with the next line, this clears the description text on every selection
                ' change, whether or not a type is now selected.
                If Not usedFields.ImprovementTypeIDComboBox.SelectedValue.HasValue Then usedFields.OtherImprovementTextTextBox.Value = Nothing
                If usedFields.ImprovementTypeIDComboBox.SelectedValue.HasValue Then usedFields.OtherImprovementTextTextBox.Value = Nothing
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
                ' Runs after the permission refresh, so the Disabled or enabled state of the
                ' description box reflects the newly selected type's ISOTHER flag.
                RefreshState()
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "ImprovementTypeIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "ImprovementTypeIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        Public Sub OtherImprovementTextTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                Dim usedFields = _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "OtherImprovementTextTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "OtherImprovementTextTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Sets modal permissions from the dirty flag, Main_IsValid and the record ID. For example,
        ''' a dirty form with no currency chosen hides Save. A clean form resets the Cancel caption,
        ''' and a form with no improvement ID hides Delete. Neither parameter is read.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim usedFields = _cfg.Fields
            Dim isFormDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isFormValid As Boolean = True

            If Not Main_IsValid() Then isFormValid = False

            ' Keeps the stored dirty flag in step with the binder on every refresh.
            If isFormDirty <> m_PreviousDirtyStatus Then
                m_PreviousDirtyStatus = isFormDirty
            End If


            ' Save is offered only when there are unsaved edits and every required field is
            ' filled. Otherwise it is hidden and cannot be used.
            If isFormDirty AndAlso isFormValid Then
                usedFields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                usedFields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.HiddenAndDisableInteractions
            End If

            If Not isFormDirty Then
                usedFields.MainCancelButton.ResetCaption()
            Else
                ' The ampersand makes C the mnemonic key for the button when the form has unsaved
                ' edits.
                usedFields.MainCancelButton.Caption = "&Cancel"
            End If

            ' Cancel stays enabled in every case, so the dialog can always be left.
            usedFields.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            ' An existing record has an improvement ID, so only existing records can be deleted. A
            ' new record's Delete button is hidden.
            If usedFields.TaxCapitalGainPropertyImprovementID.HasValue Then
                usedFields.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                usedFields.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.HiddenAndDisableInteractions
            End If

        End Sub
        ''' <summary>
        ''' Returns False at the first missing required value, checking property, currency, amount,
        ''' date, improvement type and the looked-up short address. It returns True only when all
        ''' six are present.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            Dim usedFields = _cfg.Fields
            If Not usedFields.TaxCapitalGainPropertyID.HasValue Then Return False
            If Not usedFields.CurrencyIDComboBox.SelectedValue.HasValue Then Return False
            If usedFields.ImprovementAmtTextBox.Value Is Nothing Then Return False
            If Not usedFields.ImprovementDateDatePicker.Value.HasValue Then Return False
            If Not usedFields.ImprovementTypeIDComboBox.SelectedValue.HasValue Then Return False
            If usedFields.PropertyShortAddressTextBox.Value Is Nothing Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Builds the state from the improvement ID and the type selection. The first two arguments
        ''' are complementary flags for new versus existing records. The third is True when no type
        ''' is selected or when the selected row's ISOTHER field is not exactly True. For example, a
        ''' type whose ISOTHER is False yields True, and a type whose ISOTHER is True yields False.
        ''' </summary>
        Protected Function GetState() As State
            Dim usedFields = _cfg.Fields
            ' OrElse short-circuits, so SelectedDataRow is read only when a type is actually
            ' selected.
            Return New State(Not usedFields.TaxCapitalGainPropertyImprovementID.HasValue,
                             usedFields.TaxCapitalGainPropertyImprovementID.HasValue,
                             Not usedFields.ImprovementTypeIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(usedFields.ImprovementTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.ImprovementType.Fields.ISOTHER), True))
        End Function

        ''' <summary>
        ''' Recomputes the state snapshot and applies state-level permissions. Each control's state
        ''' is reset before any rule is set, then applied.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Save and Delete get no state rule here. Resetting and reapplying them clears
                    ' any earlier state-level setting while leaving their modal permissions to
                    ' Main_RefreshControlPermissions.
                    .MainSaveButton.ControlPermissions.ResetState()

                    .MainDeleteButton.ControlPermissions.ResetState()

                    ' Resetting first means a Disabled state from a previous non-other type does
                    ' not linger after switching to a type flagged as other.
                    .OtherImprovementTextTextBox.ControlPermissions.ResetState()
                    ' The description box is disabled whenever the type is not an other type,
                    ' which includes when no type is selected.
                    If _currentState.ImprovementTypeID_IsNotOther = True Then .OtherImprovementTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    .OtherImprovementTextTextBox.ControlPermissions.ApplyPermissionType()


                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyImprovement\TaxCapitalGainPropertyImprovement.Editor\BusinessLogic.vb",
                                  "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Saves through the data binder and decides what happens to the dialog. If the screen
        ''' closes on save, the result is set to OK. If it does not reset on save, the screen is
        ''' reinitialised on the record's current ID. If it resets on save, the screen is
        ''' reinitialised without a target ID.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim success As Boolean = True
            With _cfg.Fields
                ' Guards calls from the keyboard shortcut and elsewhere: nothing happens unless
                ' Save is currently Enabled.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Enabled Then Exit Sub
                ' Main_PreSave can veto the save, in which case Main_Save is never called.
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
                Dim saveResult As Boolean = _cfg.DataBinder.Main_Save
                If saveResult And success Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        If _cfg.IsResetOnSave = False Then
                            _cfg.IsInitialised = False
                            ' The record's current ID is copied into the spawn parameters before
                            ' Refresh, so the reinitialised screen loads the record that was just
                            ' saved.
                            _cfg.SpawnParameters.TaxCapitalGainPropertyImprovementID = .TaxCapitalGainPropertyImprovementID
                            _cfg.Refresh()
                        End If
                    End If
                End If
                ' Evaluated separately from the branch above. When IsCloseOnSave and IsResetOnSave
                ' are both true, the OK result is set and the screen is also reinitialised.
                If saveResult And success AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Closes with a Cancel result straight away, without prompting, even when there are
        ''' unsaved edits.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim usedFields = _cfg.Fields
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End Sub

        ''' <summary>
        ''' Deletes only after the user answers Yes. The dialog result is set to OK only when
        ''' DataBinder.Delete reports success, so a declined or failed delete leaves the dialog
        ''' open.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim usedFields = _cfg.Fields
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                If _cfg.DataBinder.Delete() Then _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        End Sub

    End Class
End Namespace
