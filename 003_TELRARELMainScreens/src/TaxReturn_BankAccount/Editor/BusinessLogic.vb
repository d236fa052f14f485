Namespace TaxReturn_BankAccount.Editor

    ''' <summary>
    ''' Screen logic for the US bank account editor. It handles shortcut keys, marks the data dirty
    ''' on edits, greys fields from the current State, and runs save and cancel.
    ''' </summary>
    Public Class BusinessLogic

#Region " Private Vars and Constructors "

        Private ReadOnly _cfg As Configuration
        Private _currentState As State

#End Region

#Region " Public Objects "

        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Control Events "

        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg

                    'Most common next/previous processing is done
                    'in the Base ProcessCmdKey  function.

                    If e.KeyCode = Keys.F7 Then
                        'Force  tab
                        .SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    End If

                    If e.KeyCode = Keys.F8 Then
                        'Force  shift-tab
                        .SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    End If

                    ' F12 only highlights Save and does not save. Alt+S does the save.
                    If e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    End If

                    ' Alt+S runs the same path as a click, but only while Save is editable.
                    ' Otherwise the key is swallowed with no action.
                    If e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType =
                            RalnoRo.WinForms.Security.PermissionType.Editable Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType =
                            RalnoRo.WinForms.Security.PermissionType.Editable Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                ' ScreenDataException must be caught before Exception, or its user message and
                ' parameter text would be lost.
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                'Deal with Errors that have a critical error
                'message box, observed in KeyDown, MouseDown, Paint
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub USBankAccountNoTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                Dim fields = _cfg.Fields

                'Mark the screen data as changed/dirty. Another way is to call Main_SavePreChecks
                'in a child business logic, which here would mean the whole of this sub could be
                'generated. 
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any)

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                'Deal with Errors that have a critical error
                'message box, observed in KeyDown, MouseDown, Paint
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub USBankAccountTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                Dim fields = _cfg.Fields

                'Mark the screen data as changed/dirty. Another way is to call Main_SavePreChecks
                'in a child business logic, which here would mean the whole of this sub could be
                'generated. 
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any)

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                'Deal with Errors that have a critical error
                'message box, observed in KeyDown, MouseDown, Paint
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub USBankRoutingNoTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                Dim fields = _cfg.Fields

                'Mark the screen data as changed/dirty. Another way is to call Main_SavePreChecks
                'in a child business logic, which here would mean the whole of this sub could be
                'generated. 
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any)

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                'Deal with Errors that have a critical error
                'message box, observed in KeyDown, MouseDown, Paint
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub USBankYNANswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Whichever answer is picked, including none, these six lines clear the
                    ' account number, type and routing number. Switching from Yes to No and back
                    ' loses the typed values.
                    If .USBankYNANswerIDComboBox.SelectedValue Is Nothing Then .USBankAccountNoTextBox.Value = Nothing
                    If .USBankYNANswerIDComboBox.SelectedValue IsNot Nothing Then .USBankAccountNoTextBox.Value = Nothing
                    If .USBankYNANswerIDComboBox.SelectedValue Is Nothing Then .USBankAccountTypeIDComboBox.SelectedValue = Nothing
                    If .USBankYNANswerIDComboBox.SelectedValue IsNot Nothing Then .USBankAccountTypeIDComboBox.SelectedValue = Nothing
                    If .USBankYNANswerIDComboBox.SelectedValue Is Nothing Then .USBankRoutingNoTextBox.Value = Nothing
                    If .USBankYNANswerIDComboBox.SelectedValue IsNot Nothing Then .USBankRoutingNoTextBox.Value = Nothing

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any)

                    'Refresh after logic, for later state settings
                    RefreshState()

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                'Deal with Errors that have a critical error
                'message box, observed in KeyDown, MouseDown, Paint
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub


#End Region

#Region "Main ControlPermissions"

        Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

            'Primary way the Save and Cancel button behaviours are set, also impacts
            'the DataBinder.
            Dim fields = _cfg.Fields
            Dim dirty As Boolean = _cfg.DataBinder.IsDirty
            ' As a Static local, this keeps its value between calls on the same instance.
            Static lastDirty As Boolean
            Dim saveAlwaysEnabled As Boolean = True

            If dirty <> lastDirty Then
                lastDirty = dirty
            End If

            ' Because saveAlwaysEnabled is True, Save is editable exactly when the data is dirty.
            ' This modal setting sits alongside the state greying from RefreshState.
            If dirty AndAlso saveAlwaysEnabled Then
                fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            Else
                fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.RecordUnselected
            End If

            'Note: it's not strictly required to put all permission setting in one sub. Only
            'if there really is interaction.
            If Not dirty Then
                fields.MainCancelButton.ResetCaption()
            Else
                ' While there are unsaved changes, the caption carries the & mnemonic for Alt+C.
                ' When clean, the default caption is restored.
                fields.MainCancelButton.Caption = "&" & "Cancel"
            End If
            ' Cancel is left editable whether or not there are changes.
            fields.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

        End Sub

#End Region

#Region " State Logic "

        ''' <summary>
        ''' State is rebuilt from the current field values each time it is requested. It is not
        ''' cached between refreshes.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                ' A missing Yes/No selection, or a row whose IsYes field does not match True,
                ' counts as not-Yes. The three detail fields then stay greyed until a Yes row is
                ' chosen. A nationality or final flag that is not exactly True counts as False.
                Return New State(Not .TaxReturnID.HasValue,
                                 .TaxReturnID.HasValue,
                                 Common.Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                                 Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
                                 (.USBankYNANswerIDComboBox.SelectedValue Is Nothing OrElse
                                  Not Common.Helpers.GeneralHelpers.ExactMatch(.USBankYNANswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.IsYes), True))
                    )

            End With

        End Function

        Public Sub RefreshState()

            Try
                Dim fields = _cfg.Fields

                _currentState = GetState()

                ' Clears the previous state greying first. The overrides below only ever set
                ' Greyed, so without this reset a field would stay greyed after its condition
                ' cleared.
                fields.MainSaveButton.ControlPermissions.ResetState()
                fields.USBankAccountNoTextBox.ControlPermissions.ResetState()
                fields.USBankAccountTypeIDComboBox.ControlPermissions.ResetState()
                fields.USBankRoutingNoTextBox.ControlPermissions.ResetState()
                fields.USBankYNANswerIDComboBox.ControlPermissions.ResetState()

                'State Permission Overrides
                If _currentState.IsNotValidNationality Then fields.USBankAccountNoTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.TaxReturnStatusID_IsFinal Then fields.USBankAccountNoTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.USBankYNANswerID_IsNotYes Then fields.USBankAccountNoTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.IsNotValidNationality Then fields.USBankAccountTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.TaxReturnStatusID_IsFinal Then fields.USBankAccountTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.USBankYNANswerID_IsNotYes Then fields.USBankAccountTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.IsNotValidNationality Then fields.USBankRoutingNoTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.TaxReturnStatusID_IsFinal Then fields.USBankRoutingNoTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.USBankYNANswerID_IsNotYes Then fields.USBankRoutingNoTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.IsNotValidNationality Then fields.USBankYNANswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.TaxReturnStatusID_IsFinal Then fields.USBankYNANswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.IsNotValidNationality Then fields.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed
                If _currentState.TaxReturnStatusID_IsFinal Then fields.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Greyed

                'Reset the permission level with changes
                fields.USBankAccountNoTextBox.ControlPermissions.ApplyPermissionType()
                fields.USBankAccountTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                fields.USBankRoutingNoTextBox.ControlPermissions.ApplyPermissionType()
                fields.USBankYNANswerIDComboBox.ControlPermissions.ApplyPermissionType()
                fields.MainSaveButton.ControlPermissions.ApplyPermissionType()

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                'Deal with Errors that have a critical error
                'message box, observed in KeyDown, MouseDown, Paint
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region " Save and Cancel "

        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

            ' Nothing in this method sets this to False, so only the save result decides whether
            ' the screen closes or reloads.
            Dim okToClose As Boolean = True

            With _cfg.Fields
                ' Checked again here because this method is also called directly from KeyDown with
                ' Nothing arguments.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable Then
                    'If there are any pre-save checks, they should be observed here
                    If _cfg.DataBinder.Main_PreSave Then
                        'Call save and close 
                        Dim saveOk As Boolean = _cfg.DataBinder.Main_Save()
                        ' If Main_PreSave or Main_Save fails, the form stays open with the user's
                        ' edits and the dirty flag intact.
                        If saveOk And okToClose Then
                            If _cfg.IsCloseOnSave Then
                                ' Setting DialogResult on a modal dialog closes it.
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    'Drilldown Form processing
                                    _cfg.IsInitialised = False
                                    ' Reloads the same return in place instead of closing.
                                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If

                        If saveOk And okToClose Then
                            ' If both IsCloseOnSave and IsResetOnSave are set, the dialog result
                            ' is set and the screen is also reset.
                            If _cfg.IsResetOnSave Then
                                'Reset screen for next use. Move this code inside the If..End if
                                'block for the DataBinder.Main_Save call If the screen is type
                                'Main or Drilldown Editor, and the form should stay in editable mode
                                'should data be successfully saved
                                _cfg.IsInitialised = False
                                _cfg.Refresh()
                            End If
                        End If

                    End If

                End If
            End With

        End Sub

        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                ' Closes without asking about unsaved edits. Any changes are discarded.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

#End Region

    End Class

End Namespace
