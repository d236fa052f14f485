' Runs the residential-address editor: it handles keys and field edits, decides which address
' controls may be edited, and saves or cancels the dialog. Each field-change handler marks the
' data binder dirty and calls Main_RefreshControlPermissions, which sets the modal permissions of
' the Save and Cancel buttons from that dirty flag. The country handler also calls RefreshState,
' which takes a State snapshot from GetState, resets each control's permissions, grants
' ConditionallyEnabled where a condition holds, then applies the result. The event handlers and
' RefreshState route exceptions into the shared Configuration's abort-and-close flag, which the
' main form then treats as a critical screen error.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Main.Extensions


Namespace TaxReturn_ResidentialAddress.Editor

''' <summary>
''' Keeps no screen data of its own apart from CurrentState; every control, the binder and the
''' dialog are reached through the Configuration given to the constructor.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Configuration shared with the screen; supplies Fields, DataBinder, DialogForm, the save-mode
    ''' flags and the abort-and-close handling used throughout.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Written only by RefreshState, through the auto-property's backing field _CurrentState,
    ''' because the property itself is ReadOnly.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

    Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "Editor Events"

    ''' <summary>
    ''' Maps function keys and Alt shortcuts onto navigation and the Save and Cancel actions.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                ' F7 and F8 move focus from the active control, passing False and True
                ' respectively to the configuration's SelectNextControl.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    .Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    With .Fields.MainSaveButton
                        If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Select()
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End With
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    With .Fields.MainCancelButton
                        If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Select()
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End With
                End If
            End With

        Catch cie As ScreenDataException
            ' A ScreenDataException carries its own parameter text and user-facing message into
            ' the abort; any other exception is passed on as it is.
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Finally runs on success too, so the main form is told about the critical error
            ' whenever the abort flag is set by the time the handler ends.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Every edit marks the binder dirty before refreshing permissions, because
    ''' Main_RefreshControlPermissions reads IsDirty to decide whether Save is fully enabled.
    ''' </summary>
    Public Sub ResidenceTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With
        Catch cie As ScreenDataException
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub ResidentialApartmentNoTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With
        Catch cie As ScreenDataException
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub ResidentialCountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Whether or not a country is now selected, county and US state are both cleared,
                ' so changing country always empties those two dependent fields.
                If Not .ResidentialCountryIDComboBox.SelectedValue.HasValue Then .ResidentialCountyTextBox.Value = Nothing
                If .ResidentialCountryIDComboBox.SelectedValue.HasValue Then .ResidentialCountyTextBox.Value = Nothing
                If Not .ResidentialCountryIDComboBox.SelectedValue.HasValue Then .ResidentialUSStateIDComboBox.SelectedValue = Nothing
                If .ResidentialCountryIDComboBox.SelectedValue.HasValue Then .ResidentialUSStateIDComboBox.SelectedValue = Nothing
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Undefined)
                ' The country selection feeds the US and non-US flags built in GetState, so a
                ' country change also has to recompute which address controls may be edited.
                RefreshState()
            End With
        Catch cie As ScreenDataException
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub ResidentialCountyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With
        Catch cie As ScreenDataException
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub ResidentialPostCodeTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With
        Catch cie As ScreenDataException
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub ResidentialStreetAddressTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With
        Catch cie As ScreenDataException
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub ResidentialTownTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With
        Catch cie As ScreenDataException
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the country handler, this only refreshes the button permissions; the selected US
    ''' state does not take part in GetState.
    ''' </summary>
    Public Sub ResidentialUSStateIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Undefined)
            End With
        Catch cie As ScreenDataException
            _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region



    ''' <summary>
    ''' Sets only the modal layer of the Save and Cancel permissions; the state layer comes from
    ''' RefreshState.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Static lastIsDirty As Boolean
        With _cfg.Fields
            Dim newIsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim newSaveIncludedInDirty As Boolean = True

            If newIsDirty <> lastIsDirty Then
                lastIsDirty = newIsDirty
            End If

            ' Example: after any edit IsDirty is True, so Save becomes Enabled; on a freshly
            ' loaded screen it falls back to Enabled_DefaultIfPrevious.
            If newIsDirty AndAlso newSaveIncludedInDirty Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled_DefaultIfPrevious
            End If

            ' While the data is dirty the Cancel caption becomes "&Cancel", matching the Alt+C
            ' shortcut in KeyDown; otherwise the control's own caption is restored.
            If Not newIsDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is always kept enabled at the modal level so the dialog can be closed
            ' whatever the data state.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With
    End Sub

    ''' <summary>
    ''' Builds a fresh State from the current field values; the arguments are passed positionally,
    ''' so their order must follow the State constructor.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields

            ' The two country arguments are True when no country is selected or when the selected
            ' row's ISNOTUS or ISUS column is True. With no country chosen, both are True at once,
            ' which in RefreshState lets both county and US state become conditionally enabled.
            Dim currentState As New State(Not (.TaxReturnID.HasValue),
                                          .TaxReturnID.HasValue,
                                          ExactMatch(.IsNotValidNationality, True),
                                          Not (.ResidentialCountryIDComboBox.SelectedValue.HasValue) OrElse ExactMatch(.ResidentialCountryIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.Country.Fields.ISNOTUS), True),
                                          Not (.ResidentialCountryIDComboBox.SelectedValue.HasValue) OrElse ExactMatch(.ResidentialCountryIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.Country.Fields.ISUS), True),
                                          ExactMatch(.TaxReturnStatusID_IsFinal, True),
                                          ExactMatch(.VersionNo, 1)
                                )
            Return currentState

        End With
    End Function

    Public Sub RefreshState()
        With _cfg.Fields
            Try
                ' The snapshot is taken before any permission change, so every condition below
                ' sees the same values.
                _currentState = GetState()

                ' Disable All Controls 

                .MainSaveButton.ControlPermissions.ResetState()
                .ResidenceTypeIDComboBox.ControlPermissions.ResetState()
                .ResidentialApartmentNoTextBox.ControlPermissions.ResetState()
                .ResidentialCountryIDComboBox.ControlPermissions.ResetState()
                .ResidentialCountyTextBox.ControlPermissions.ResetState()
                .ResidentialPostCodeTextBox.ControlPermissions.ResetState()
                .ResidentialStreetAddressTextBox.ControlPermissions.ResetState()
                .ResidentialTownTextBox.ControlPermissions.ResetState()
                .ResidentialUSStateIDComboBox.ControlPermissions.ResetState()

                ' Conditionally Enabled Controls

                If _CurrentState.IsNotValidNationality Then .ResidenceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                ' Several Ifs that assign the same value to one control act as an OR: here the
                ' residence type is conditionally enabled if any one of the three flags is set,
                ' and no later line turns it back off.
                If _CurrentState.TaxReturnStatusID_IsFinal Then .ResidenceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                ' VersionNoEquals1 is consulted only for the residence type; the other fields
                ' ignore the version number.
                If _CurrentState.VersionNoEquals1 Then .ResidenceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                If _CurrentState.IsNotValidNationality Then .ResidentialApartmentNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                If _CurrentState.TaxReturnStatusID_IsFinal Then .ResidentialApartmentNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                If _CurrentState.IsNotValidNationality Then .ResidentialCountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                If _CurrentState.TaxReturnStatusID_IsFinal Then .ResidentialCountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                If _CurrentState.IsNotValidNationality Then .ResidentialCountyTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                ' County additionally opens when the US flag holds. For example, a non-final
                ' return with a valid nationality and a US country gets County enabled and US
                ' state left at its reset permission, unless the non-US flag is also set.
                If _CurrentState.ResidentialCountryID_IsUS Then .ResidentialCountyTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                If _CurrentState.TaxReturnStatusID_IsFinal Then .ResidentialCountyTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                If _CurrentState.IsNotValidNationality Then .ResidentialPostCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                If _CurrentState.TaxReturnStatusID_IsFinal Then .ResidentialPostCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                If _CurrentState.IsNotValidNationality Then .ResidentialStreetAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                If _CurrentState.TaxReturnStatusID_IsFinal Then .ResidentialStreetAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                If _CurrentState.IsNotValidNationality Then .ResidentialTownTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                If _CurrentState.TaxReturnStatusID_IsFinal Then .ResidentialTownTextBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                If _CurrentState.IsNotValidNationality Then .ResidentialUSStateIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                ' The US state box opens on the non-US flag, the mirror of the county rule above.
                If _CurrentState.ResidentialCountryID_IsNotUS Then .ResidentialUSStateIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                If _CurrentState.TaxReturnStatusID_IsFinal Then .ResidentialUSStateIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                If _CurrentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled
                If _CurrentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ConditionallyEnabled

                ' For any remaining disabled controls, formally apply the "Disabled" permission type, 
                ' saves repeating the following code for every required condition above.

                .ResidenceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .ResidentialApartmentNoTextBox.ControlPermissions.ApplyPermissionType()
                .ResidentialCountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .ResidentialCountyTextBox.ControlPermissions.ApplyPermissionType()
                .ResidentialPostCodeTextBox.ControlPermissions.ApplyPermissionType()
                .ResidentialStreetAddressTextBox.ControlPermissions.ApplyPermissionType()
                .ResidentialTownTextBox.ControlPermissions.ApplyPermissionType()
                .ResidentialUSStateIDComboBox.ControlPermissions.ApplyPermissionType()

                ' Save is applied after the address fields, matching the order in which its
                ' conditions were set.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            Catch cie As ScreenDataException
                ' The errors are handled here rather than passed up, so a caller such as the
                ' country handler continues after a failed refresh with the abort flag already
                ' set.
                _cfg.SetAbortAndClose(cie, cie.Message, cie.ParameterText, cie.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Saves only when Save is currently Enabled, re-checking even when reached through the Alt+S
    ''' shortcut.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim isAutoCloseAllowed As Boolean = True
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                ' Main_PreSave acts as a gate; a False result stops the save and leaves the dialog
                ' open without a refresh.
                If _CFG.DataBinder.Main_PreSave() Then
                    ' The Boolean returned by Main_Save decides whether any close or reload
                    ' follows.
                    Dim isRefreshRequired As Boolean = _CFG.DataBinder.Main_Save()
                    If isRefreshRequired And isAutoCloseAllowed Then
                        ' In close-on-save mode the dialog returns OK to its caller instead of
                        ' reloading.
                        If _CFG.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _CFG.IsResetOnSave Then
                                ' Clearing IsInitialised before Refresh forces full setup; copying
                                ' TaxReturnID into the spawn parameters makes the reload open the
                                ' return that was just saved.
                                _CFG.IsInitialised = False   ' forces setup
                                _CFG.SpawnParameters.TaxReturnID = .TaxReturnID
                                _CFG.Refresh()
                            End If
                        End If
                    End If
                    ' Reset-on-save reloads without passing the TaxReturnID on. If both
                    ' IsCloseOnSave and IsResetOnSave are True, DialogResult is set to OK and this
                    ' reset refresh still runs afterwards.
                    If isRefreshRequired And isAutoCloseAllowed AndAlso _CFG.IsResetOnSave Then
                        _CFG.IsInitialised = False
                        _CFG.Refresh()
                    End If
                End If
            End If
        End With
    End Sub
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Sets Cancel as the result before closing, so the caller can tell a cancel from an OK
            ' save.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

End Class
End Namespace
