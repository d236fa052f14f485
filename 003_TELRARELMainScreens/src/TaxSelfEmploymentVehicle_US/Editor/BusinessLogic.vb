' Drives the editor screen for a self-employment vehicle record: keyboard shortcuts, field change
' handlers, validation, button permissions, state-based locking and the Save, Cancel and Delete
' actions. All of it works through the shared Configuration in _cfg, reading controls from its
' Fields and flagging edits on its DataBinder. Field change handlers mark the binder dirty and
' call Main_RefreshControlPermissions, which asks Main_IsValid whether Save may be enabled.
' RefreshState rebuilds a State from the record ID and proforma flag and locks fields from it. The
' public handlers route failures into SetAbortAndClose and escalate through
' MainForm.ScreenCriticalError in their Finally blocks.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings


Namespace TaxSelfEmploymentVehicle_US.Editor
    ''' <summary>
    ''' Apart from the cached State and one Boolean field, holds no screen data; every control and
    ''' value is reached through the Configuration given to the constructor.
    ''' </summary>
    Public Class BusinessLogic

#Region " SetupControls "
        ''' <summary>
        ''' Set once in the constructor; every member reads Fields, DataBinder, DialogForm and the
        ''' abort flags from it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region
#Region " KeyDown "
        ''' <summary>
        ''' F7 and F8 move focus from the active control, differing only in the Boolean passed to
        ''' SelectNextControl; Alt+S and Alt+C run the Save and Cancel handlers directly.
        ''' </summary>
        Public Sub KeyDown(e As Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Windows.Forms.Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
                        ' F12 and F11 only call Highlight on the button and do not run its action,
                        ' unlike Alt+S and Alt+C below.
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own parameter text and user message, so it is
                ' passed on in full; any other exception is reported with only the exception.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs whether or not an exception occurred, so an abort flag already set
                ' elsewhere on the Configuration also triggers the critical-error path here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region
#Region " CONTROL SUPPORT "
#Region " HasNoProformaData "
        Public Sub HasNoProformaData_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The asterisk marks the vehicle name as required, matching Main_IsValid,
                    ' which demands a vehicle name only when this flag is True.
                    If .HasNoProformaData = True Then
                        .VehicleNameTextBox_Label.Caption = "Vehicle Name / Registration: *"
                    Else
                        .VehicleNameTextBox_Label.Caption = "Vehicle Name / Registration: "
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

#End Region

#Region " TaxReturnID "
        Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The selection is cleared first so a value chosen under the previous tax
                    ' return never survives; with no tax return the combo stays empty and
                    ' Main_IsValid then fails.
                    .TaxSelfEmploymentIDComboBox.SelectedValue = Nothing
                    If .TaxReturnID IsNot Nothing Then
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
                        ' Reloads the business list for the new tax return and keeps the result in
                        ' SCREENDATA; a failed result is thrown as a ScreenDataException, which
                        ' the catch below turns into abort-and-close.
                        SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.Get(.TaxReturnID, Nothing, False, True, Nothing)
                        If Not SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM, False, False)
                        ' WFSV.IsSuppressEvents is set only while Initialize fills the combo with
                        ' ID values and business-name captions, and is cleared right after.
                        WFSV.IsSuppressEvents = True
                        .TaxSelfEmploymentIDComboBox.Initialize(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Data,
                                                                TaxSelfEmployment_USSimpleList.Fields.TAXSELFEMPLOYMENTID,
                                                                TaxSelfEmployment_USSimpleList.Fields.BUSINESSFULLNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' Without a tax return the combo's dependency permission becomes Modal
                        ' instead of Allow, so it cannot be used until a return is chosen.
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modal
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
#End Region
#Region " BusinessMileageCountTextBox "
        Public Sub BusinessMileageCountTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Any edit marks the binder dirty before the refresh, so the refresh sees
                    ' dirty = True and can enable Save once Main_IsValid passes.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Naught)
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
#Region " CarServiceDateDatePicker "
        Public Sub CarServiceDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Naught)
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
#Region " CommutingMileageCountTextBox "
        Public Sub CommutingMileageCountTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Naught)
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
#Region " PersonalMileageCountTextBox "
        Public Sub PersonalMileageCountTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Naught)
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
#Region " VehicleNameTextBox "
        Public Sub VehicleNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Naught)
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
#Region " TAXSELFEMPLOYMENTIDBox "
        ''' <summary>
        ''' Same pattern as the text handlers above: a new business selection marks the data dirty
        ''' and re-evaluates Save, Cancel and Delete.
        ''' </summary>
        Public Sub TaxSelfEmploymentIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Naught)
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
#Region " Control Permissions "
        Private sw As Boolean
        ''' <summary>
        ''' Has no Try of its own, so any exception propagates to the calling handler's catch
        ''' blocks; the userInteractionType and gridName arguments are not read here.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields
                Dim dirty = _cfg.DataBinder.IsDirty
                Dim valid = True
                If Not Main_IsValid() Then valid = False
                If dirty <> sw Then sw = dirty
                ' Save is allowed only when there are unsaved edits and every required field is
                ' filled; for example, dirty with an empty service date leaves Save disabled.
                If dirty AndAlso valid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                ' With no edits the Cancel button goes back to its default caption; once dirty it
                ' reads "&Cancel", while staying allowed in both cases.
                If dirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                ' Delete needs a saved record, so a new record without a vehicle ID keeps Delete
                ' disabled.
                If .TaxSelfEmploymentVehicleID Is Nothing Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                End If
            End With
        End Sub
#End Region
#Region " Validation "
        ''' <summary>
        ''' Returns False at the first empty required value; the three mileage counts, the service
        ''' date and the business selection are always required.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .BusinessMileageCountTextBox.Value Is Nothing Then Return False
                If .CarServiceDateDatePicker.Value Is Nothing Then Return False
                If .CommutingMileageCountTextBox.Value Is Nothing Then Return False
                If .PersonalMileageCountTextBox.Value Is Nothing Then Return False

                ' Compared as a nullable: True requires the vehicle name, while False or Nothing
                ' make the comparison not True, so the name is optional; for example Nothing skips
                ' the check.
                Dim hasNoProformaData As Boolean? = .HasNoProformaData
                If hasNoProformaData = True Then
                    If .VehicleNameTextBox.Value Is Nothing Then Return False
                End If
                ' Checked after the vehicle name, so a missing business selection still fails
                ' validation even when every text field is filled.
                If .TaxSelfEmploymentIDComboBox.SelectedValue Is Nothing Then Return False
            End With
            Return True
        End Function
#End Region

#End Region

#Region " STATE LOGIC "
        ''' <summary>
        ''' Cached by RefreshState and exposed read-only to the rest of the assembly.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
#Region " GetState "
        ''' <summary>
        ''' Builds State from three flags: no vehicle ID, has a vehicle ID (always the opposite of
        ''' the first), and whether HasProformaData exactly matches True per
        ''' GeneralHelpers.ExactMatch.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State((.TaxSelfEmploymentVehicleID Is Nothing),
                                 (.TaxSelfEmploymentVehicleID IsNot Nothing),
                                 GeneralHelpers.ExactMatch(.HasProformaData, True))
            End With
        End Function
#End Region
#Region " RefreshState "
        ''' <summary>
        ''' Recomputes the state, then resets, sets and applies the state permissions of the date,
        ''' name, business combo, Save and Delete controls.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Resetting first drops any Modal lock left by an earlier state, so a record
                    ' that no longer has proforma data unlocks these fields.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .CarServiceDateDatePicker.ControlPermissions.ResetState()
                    .VehicleNameTextBox.ControlPermissions.ResetState()
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.ResetState()

                    'HasProformaData - True   
                    If _currentState.HasProformaData Then .CarServiceDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Modal
                    'HasProformaData - True   
                    If _currentState.HasProformaData Then .TaxSelfEmploymentIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Modal
                    'HasProformaData - True   
                    If _currentState.HasProformaData Then .VehicleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Modal

                    ' Apply runs only after all state permissions are set; Save and Delete receive
                    ' no state permission here but are still reset and reapplied.
                    .CarServiceDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .VehicleNameTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.ApplyPermissionType()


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
#End Region

#Region " CONTROL ACTION "
#Region " MainSaveButtonClick (MainSaveButton/Click) "
        ''' <summary>
        ''' Save proceeds only when the button is allowed and Main_PreSave succeeds; what follows a
        ''' successful save depends on IsCloseOnSave and IsResetOnSave.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim nextStep As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso _cfg.DataBinder.Main_PreSave() Then
                    Dim successfulSave = _cfg.DataBinder.Main_Save()
                    If successfulSave And nextStep Then
                        ' Close-on-save ends the dialog with OK; otherwise, unless reset-on-save
                        ' is set, the screen reloads the record just saved.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            ' Clearing IsInitialised and copying the current vehicle ID into
                            ' SpawnParameters makes Refresh reopen this record, including an ID
                            ' assigned by the save.
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxSelfEmploymentVehicleID = .TaxSelfEmploymentVehicleID
                            _cfg.Refresh()
                        End If
                    End If
                    If successfulSave And nextStep Then
                        ' Reset-on-save also reinitialises, but without copying the ID, so the
                        ' refresh starts from the spawn parameters as they stand.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub
#End Region
#Region " CancelButtonClick (CancelButton/Click) "
        ''' <summary>
        ''' Closes with Cancel at once, with no check for unsaved edits, so dirty changes are
        ''' discarded.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub
#End Region
#Region " DeleteButtonClick (DeleteButton/Click) "
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Asks for confirmation first; the dialog result becomes OK only when the user
                ' answers Yes and DataBinder.Delete returns True, otherwise the screen stays open.
                Dim Result = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
                If Result = DialogResult.Yes AndAlso _cfg.DataBinder.Delete() Then _cfg.DialogForm.DialogResult = DialogResult.OK
            End With
        End Sub
#End Region
#End Region

    End Class
End Namespace
