' Runs the editor screen for a self-employment vehicle record: it handles keystrokes and field
' edits, keeps the Save, Cancel and Delete buttons and the locked fields in step with the data,
' and carries out save, cancel and delete. Each edit handler marks the DataBinder dirty and calls
' Main_RefreshControlPermissions, which asks Main_IsValid whether Save may be enabled.
' RefreshState builds a State from the record ID and the proforma flag, then locks fields from it.
' All shared data lives in the Configuration held in _cfg. KeyDown, the change handlers and
' RefreshState pass exceptions to SetAbortAndClose, then call MainForm.ScreenCriticalError
' whenever the abort flag is set.
Imports Telerik.WinControls
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Messages
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Main.Screens.TaxSelfEmploymentVehicle_NonUS.Editor
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxSelfEmploymentVehicle_NonUS.Editor
Public Class BusinessLogic

#Region "Variables and Properties"
    ''' <summary>
    ''' The screen's Configuration, set once in the constructor; it supplies the fields, DataBinder,
    ''' dialog form, spawn parameters and abort flags that every method here reads or changes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot built by GetState inside RefreshState and exposed through CurrentState; it stays
    ''' Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Copy of DataBinder.IsDirty as of the last Main_RefreshControlPermissions call, which is the
    ''' only place it is written.
    ''' </summary>
    Private _hasChanges As Boolean

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "Form Specific Methods"
    ''' <summary>
    ''' F7 and F8 move focus through SelectNextControl, passing False and True respectively. F11 and
    ''' F12 only highlight a button. Alt+S and Alt+C act only when that button is currently
    ''' Writable: they select it, then call the click handler directly with Nothing arguments. Plain
    ''' S or C without Alt does nothing.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                Select Case e.KeyCode
                    Case Keys.F7
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Case Keys.F8
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Case Keys.F12
                        _cfg.Fields.MainSaveButton.Highlight()
                    Case Keys.S
                        If e.Alt Then
                            ' This gate uses the same Writable test as MainSaveButton_Click. So
                            ' Alt+S on a clean or invalid record, where Save is ReadOnly, neither
                            ' selects the button nor saves.
                            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Writable Then
                                .Fields.MainSaveButton.Select()
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                    Case Keys.F11
                        _cfg.Fields.MainCancelButton.Highlight()
                    Case Keys.C
                        If e.Alt Then
                            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Writable Then
                                .Fields.MainCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                End Select
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException carries parameter text and a user message, and both are passed
            ' on. Any other exception goes through the single-argument overload.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs whether or not an exception occurred, so any code that set the abort flag also
            ' triggers the critical-error path.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Toggles the trailing asterisk on the vehicle name label. This matches Main_IsValid, which
    ''' requires a vehicle name only when HasNoProformaData is set.
    ''' </summary>
    Public Sub HasNoProformaData_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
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
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Whenever the tax return changes, the business combo is cleared and either reloaded for the
    ''' new return or locked.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' Clearing the selection first means a business from the previous return never
                ' stays selected. Main_IsValid therefore fails until the user picks again.
                .TaxSelfEmploymentIDComboBox.SelectedValue = Nothing

                If .TaxReturnID.HasValue Then

                    ' Only the dependency layer of the combo's permissions is changed here. The
                    ' modal and state layers are set by Main_RefreshControlPermissions and
                    ' RefreshState.
                    _cfg.Fields.TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Writable

                    SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM =
                            RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.Get(.TaxReturnID, Nothing, False, True, Nothing)

                    ' A failed load throws a ScreenDataException built from the result. The catch
                    ' below turns it into an abort-and-close of the screen.
                    If Not SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM)
                    Else
                        ' Events are suppressed while Initialize fills the combo, binding
                        ' TAXSELFEMPLOYMENTID as the value and BUSINESSFULLNAME as the display
                        ' text, and are re-enabled straight after.
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        _cfg.Fields.TaxSelfEmploymentIDComboBox.Initialize(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Data, Common.DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID, Common.DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields.BUSINESSFULLNAME)

                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    End If
                Else
                    ' With no tax return ID there is nothing to list, so the combo is disabled and
                    ' locked instead.
                    _cfg.Fields.TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DisabledAndLocked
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
    ''' Each of the six edit handlers does the same two things: it flags the binder dirty, then
    ''' recomputes button permissions. Any edit therefore enables Save once Main_IsValid passes.
    ''' </summary>
    Public Sub BusinessMileageCountTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Other)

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


    Public Sub CarServiceDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Other)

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


    Public Sub CommutingMileageCountTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Other)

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


    Public Sub PersonalMileageCountTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Other)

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


    Public Sub VehicleNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Other)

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
    ''' A user's pick here both dirties the record and can satisfy the last check in Main_IsValid.
    ''' </summary>
    Public Sub TaxSelfEmploymentIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Other)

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
    ''' Neither parameter is read. Save is writable only when the record is dirty and valid. For
    ''' example, a dirty record with HasNoProformaData set and an empty vehicle name leaves Save
    ''' ReadOnly. Cancel is always writable. Delete is writable only once the record has a
    ''' TaxSelfEmploymentVehicleID.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        With _cfg.Fields
            Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            If Not Me.Main_IsValid Then
                isValid = False
            End If

            If currentIsDirty <> _hasChanges Then
                _hasChanges = currentIsDirty
            End If

            If currentIsDirty AndAlso isValid = True Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Writable
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If

            ' A clean screen keeps the button's default caption. Any unsaved change switches it to
            ' "&Cancel", where the ampersand marks C as the access key.
            If currentIsDirty = False Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Writable

            If .TaxSelfEmploymentVehicleID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Writable
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If

        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first missing value: business mileage, service date, commuting mileage,
    ''' personal mileage, then the vehicle name (only when HasNoProformaData is set), then the
    ''' business selection. For example, all counts and the date filled but no business chosen gives
    ''' False at the last check.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields

            If .BusinessMileageCountTextBox.Value Is Nothing Then
                Return False
            End If

            If .CarServiceDateDatePicker.Value Is Nothing Then
                Return False
            End If

            If .CommutingMileageCountTextBox.Value Is Nothing Then
                Return False
            End If

            If .PersonalMileageCountTextBox.Value Is Nothing Then
                Return False
            End If

            If .HasNoProformaData AndAlso .VehicleNameTextBox.Value Is Nothing Then
                Return False
            End If
            If .TaxSelfEmploymentIDComboBox.SelectedValue Is Nothing Then
                Return False
            End If
            Return True
        End With
    End Function

    ''' <summary>
    ''' The first two arguments are opposite readings of whether a record ID exists, new versus
    ''' existing. The third is True only when HasProformaData exactly matches True.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .TaxSelfEmploymentVehicleID.HasValue,
                             .TaxSelfEmploymentVehicleID.HasValue,
                             GeneralHelpers.ExactMatch(.HasProformaData, True))
        End With
    End Function

    ''' <summary>
    ''' Order matters. Permissions are reset first, so a lock from an earlier proforma state does
    ''' not linger. The state locks are then set, and ApplyPermissionType is called last so each
    ''' control applies the final combination.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields

                _currentState = Me.GetState
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .CarServiceDateDatePicker.ControlPermissions.ResetState()
                .VehicleNameTextBox.ControlPermissions.ResetState()
                .TaxSelfEmploymentIDComboBox.ControlPermissions.ResetState()


                ' With proforma data, the service date, business combo and vehicle name become
                ' disabled and locked. The mileage boxes are not touched here.
                If _currentState.HasProformaData Then
                    .CarServiceDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisabledAndLocked
                End If
                If _currentState.HasProformaData Then
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndLocked
                End If
                If _currentState.HasProformaData Then
                    .VehicleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndLocked
                End If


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
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region

#Region "Main Save/Cancel/Delete Logic"
    ''' <summary>
    ''' Runs only while Save is Writable, and only if Main_PreSave returns True. After a successful
    ''' Main_Save, IsCloseOnSave sets DialogResult OK. Otherwise, when IsResetOnSave is False, the
    ''' screen reloads the saved record by its ID. The later IsResetOnSave check is separate from
    ''' the close branch: with both flags True, DialogResult is set and Refresh still runs.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim saveResult As Boolean
        Dim isValid As Boolean = True

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Writable Then

                If _cfg.DataBinder.Main_PreSave() = True Then

                    saveResult = _cfg.DataBinder.Main_Save
                    If saveResult And isValid Then
                        If _cfg.IsCloseOnSave = True Then
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                        ElseIf _cfg.IsResetOnSave = False Then
                            _cfg.IsInitialised = False
                            ' The ID is copied into SpawnParameters before Refresh, with
                            ' IsInitialised cleared, so a newly inserted record reopens as an
                            ' existing one with Delete enabled.
                            _cfg.SpawnParameters.TaxSelfEmploymentVehicleID = .TaxSelfEmploymentVehicleID
                            _cfg.Refresh() 'refresh
                        End If
                    End If
                    If saveResult And isValid AndAlso _cfg.IsResetOnSave = True Then
                        ' On reset, no ID is copied into SpawnParameters before the refresh.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Closes straight away with DialogResult Cancel. It does not check IsDirty, so unsaved edits
    ''' are dropped without a prompt.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            ' Nothing happens unless the user answers Yes to this confirmation.
            Dim dialog As DialogResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)

            If dialog = System.Windows.Forms.DialogResult.Yes Then

                ' The dialog is marked OK only when the binder reports a successful delete. On
                ' False the screen stays open, and the dialog is not closed here.
                If _cfg.DataBinder.Delete() = True Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
