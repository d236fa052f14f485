' Drives the correspondence-address editor of a tax return screen by reacting to shortcut keys and
' to changes in the address fields. Every field handler sets DataBinder.IsDirty before it calls
' Main_RefreshControlPermissions, which takes the save and cancel buttons' modal permissions from
' that flag, so the order of those two steps matters. Handlers whose value feeds GetState also
' call RefreshState, which takes a State snapshot and turns it into read-only rules for each
' control. Failures set the configuration's abort-and-close flag, and the main form's
' ScreenCriticalError then reports them.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_CorrespondenceAddress.Editor

    ''' <summary>
    ''' Holds no controls of its own: everything it touches is reached through the Configuration
    ''' given to the constructor. The public handlers have the usual (sender, e) event signature,
    ''' but sender and e are never read, so KeyDown can call them with Nothing.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The shared screen configuration, which gives every handler access to Fields, DataBinder,
        ''' the dialog form, the spawn parameters and the abort-and-close flag.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The last snapshot built by GetState; it stays Nothing until RefreshState first runs,
        ''' because the constructor does not build one.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Exposes the latest snapshot so other screen code can test the same flags that
        ''' RefreshState used, without building it again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration and computes no state or permissions, so RefreshState must
        ''' run before CurrentState can be relied on.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus through the configuration's SelectNextControl, passing False and
        ''' True. F12 and F11 only highlight the save and cancel buttons, while Alt+S and Alt+C
        ''' actually run the click handlers.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Alt+S saves only when the button's current permission is Enabled, the
                        ' same check MainSaveButton_Click repeats, so a disabled save cannot be
                        ' forced from the keyboard.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            ' Moves focus to the button before its click handler is called with
                            ' Nothing arguments.
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Cancel is checked against Modal rather than Enabled, which matches the
                        ' ModalPermissionType that Main_RefreshControlPermissions gives the cancel
                        ' button on every call.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                ' A screen data error carries extra parameter text and a user-facing message, and
                ' both are passed on; any other exception is recorded by itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The flag is checked in Finally, so the critical error is raised whenever the
                ' flag is set, even if it was set before this call and nothing was thrown here.
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Runs when the correspondence-address yes/no answer changes. Each of the seven address
        ''' fields is cleared whether or not an answer is now selected, so any change to this combo
        ''' wipes the address already entered.
        ''' </summary>
        Public Sub CorrespondenceAddressYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                '********************************************************************************
                '* 
                '*  1/ Have you got a correspondence address?_IsNotYes.DataItemChanged
                '*		   Customer is asking whether the tax office should send anything (e.g. return, correspondence) to a correspondence
                '*			address if it is different to the residential address.
                '*		  
                '* 			•Clear correspondence apartment number. CorrespondenceApartmentNoTextBox (TaxReturnCorrespondenceAddress.CorrespondenceApartmentNo).ClearData
                '* 			•Clear correspondence country. CorrespondenceCountryIDComboBox (TaxReturnCorrespondenceAddress.CorrespondenceCountryID).ClearData
                '* 			•Clear correspondence county name. CorrespondenceCountyTextBox (TaxReturnCorrespondenceAddress.CorrespondenceCounty).ClearData
                '* 			•Clear correspondence postcode. CorrespondencePostCodeTextBox (TaxReturnCorrespondenceAddress.CorrespondencePostCode).ClearData
                '* 			•Clear correspondence street address. CorrespondenceStreetAddressTextBox (TaxReturnCorrespondenceAddress.CorrespondenceStreetAddress).ClearData
                '* 			•Clear correspondence town name. CorrespondenceTownTextBox (TaxReturnCorrespondenceAddress.CorrespondenceTown).ClearData
                '* 			•Clear correspondence U.S. state. CorrespondenceUSStateIDComboBox (TaxReturnCorrespondenceAddress.CorrespondenceUSStateID).ClearData
                '*
                '********************************************************************************
                '3 Nov 2013

                With _cfg.Fields

                    ' Each HasValue test and its negation lead to the same assignment, so the
                    ' clearing does not depend on the new answer. For example, switching from Yes
                    ' to No and back to Yes leaves all the address fields empty.
                    If Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceApartmentNoTextBox.Value = Nothing

                    End If

                    If .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceApartmentNoTextBox.Value = Nothing

                    End If

                    If Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        ' Setting SelectedValue to Nothing leaves the country unset, and GetState
                        ' treats an unset country as both its US case and its non-US case.
                        .CorrespondenceCountryIDComboBox.SelectedValue = Nothing

                    End If

                    If .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceCountryIDComboBox.SelectedValue = Nothing

                    End If

                    If Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceCountyTextBox.Value = Nothing

                    End If

                    If .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceCountyTextBox.Value = Nothing

                    End If

                    If Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondencePostCodeTextBox.Value = Nothing

                    End If

                    If .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondencePostCodeTextBox.Value = Nothing

                    End If

                    If Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceStreetAddressTextBox.Value = Nothing

                    End If

                    If .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceStreetAddressTextBox.Value = Nothing

                    End If

                    If Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceTownTextBox.Value = Nothing

                    End If

                    If .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceTownTextBox.Value = Nothing

                    End If

                    If Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceUSStateIDComboBox.SelectedValue = Nothing

                    End If

                    If .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceUSStateIDComboBox.SelectedValue = Nothing

                    End If

                    ' IsDirty must be set before the permission refresh, because
                    ' Main_RefreshControlPermissions reads it to enable save and to relabel
                    ' cancel.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataItemChanged)
                    ' RefreshState runs last so that the snapshot sees the new answer and the
                    ' cleared country; when the answer is not Yes, the address fields become
                    ' read-only again.
                    RefreshState()

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' A text edit only marks the binder dirty and refreshes the button permissions.
        ''' RefreshState is not needed here, because GetState reads no text field.
        ''' </summary>
        Public Sub CorrespondenceApartmentNoTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                '********************************************************************************
                '* 
                '* 3b/ What is your apartment number at your correspondence address?_CorrespondenceAddress.ApartmentNo.TextChanged
                '* 
                '********************************************************************************
                '9 Nov 2013

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataItemChanged)

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Runs when the correspondence country changes. County and U.S. state are both cleared
        ''' whatever the new country is, because which of the two is editable depends on whether the
        ''' country is the US.
        ''' </summary>
        Public Sub CorrespondenceCountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                '********************************************************************************
                '* 
                '* 2b/ What country is your correspondence address in?_CorrespondenceCountry.DataItemChanged
                '* 	 Customer should select the Country that the Correspondence Address is located.
                '*
                '* 		•Clear correspondence county name. CorrespondenceCountyTextBox (TaxReturnCorrespondenceAddress.CorrespondenceCounty).ClearData
                '* 		•Clear correspondence U.S. state. CorrespondenceUSStateIDComboBox (TaxReturnCorrespondenceAddress.CorrespondenceUSStateID).ClearData
                '*
                '********************************************************************************
                '3 Oct 2013
                '10-Nov-2021 @ Added USA Detection

                With _cfg.Fields

                    ' Both branches clear the county, so a county entered for one country never
                    ' survives a change to another country.
                    If Not .CorrespondenceCountryIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceCountyTextBox.Value = Nothing

                    End If

                    If .CorrespondenceCountryIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceCountyTextBox.Value = Nothing

                    End If

                    ' The U.S. state is dropped the same way, so choosing the US again means
                    ' choosing the state again.
                    If Not .CorrespondenceCountryIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceUSStateIDComboBox.SelectedValue = Nothing

                    End If

                    If .CorrespondenceCountryIDComboBox.SelectedValue.HasValue Then
                        .CorrespondenceUSStateIDComboBox.SelectedValue = Nothing

                    End If

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataItemChanged)
                    ' RefreshState re-evaluates the US and non-US flags from the newly selected
                    ' row. For example, a country whose ISUS column is True makes the county
                    ' read-only and the state editable.
                    RefreshState()

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Follows the same pattern as the other text handlers: dirty flag, then button
        ''' permissions, with no new snapshot because the county text is not part of State.
        ''' </summary>
        Public Sub CorrespondenceCountyTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                '********************************************************************************
                '* 
                '* 2c/ What County?_CorrespondenceAddress.County.TextChanged
                '* 
                '********************************************************************************
                '9 Nov 2013

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataItemChanged)

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' The postcode is not read by GetState, so only the dirty flag and the button permissions
        ''' are refreshed.
        ''' </summary>
        Public Sub CorrespondencePostCodeTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                '********************************************************************************
                '* 
                '* 2d/ What is your postcode?_CorrespondenceAddress.PostCode.TextChanged
                '* 
                '********************************************************************************
                '9 Nov 2013

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataItemChanged)

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' The street address is not read by GetState either, so only the dirty flag and the button
        ''' permissions are refreshed.
        ''' </summary>
        Public Sub CorrespondenceStreetAddressTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                '********************************************************************************
                '* 
                '* 2b1/ What is your street address?_CorrespondenceAddress.StreetAddress.DataItemChanged
                '* 
                '********************************************************************************
                '9 Nov 2013

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataItemChanged)

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' The town is not part of State, so RefreshState is skipped and no field becomes locked or
        ''' unlocked by typing here.
        ''' </summary>
        Public Sub CorrespondenceTownTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                '********************************************************************************
                '* 
                '* 2a/ What is the town or city name in which you reside?_CorrespondenceAddress.Town.TextChanged
                '* 
                '********************************************************************************
                '9 Nov 2013

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataItemChanged)

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' This is a combo, but the U.S. state does not affect GetState, so like the text fields it
        ''' skips RefreshState.
        ''' </summary>
        Public Sub CorrespondenceUSStateIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                '********************************************************************************
                '* 
                '* 2c1/ Which U.S. State?_CorrespondenceAddress.USStateID.DataItemChanged
                '* 
                '********************************************************************************
                '3 Oct 2013

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataItemChanged)

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Sets the save and cancel buttons' modal permissions from DataBinder.IsDirty alone. The
        ''' read-only rules for the other controls are left to RefreshState.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Static previousIsDirty As Boolean
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isModal As Boolean = True

                If isDirty <> previousIsDirty Then
                    previousIsDirty = isDirty
                End If

                ' Because isModal is fixed at True, the condition reduces to isDirty: save is
                ' Enabled after any edit and Disabled on an unedited screen.
                If isDirty AndAlso isModal Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

                End If

                ' An unedited screen gets the cancel button's default caption back. After an edit
                ' the caption reads Cancel, and the ampersand marks C as the access key, which
                ' matches the Alt+C shortcut in KeyDown.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()

                Else
                    .MainCancelButton.Caption = "&Cancel"

                End If

                ' Cancel gets the Modal permission in every case, and that is what the Alt+C check
                ' in KeyDown looks for.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Modal

            End With

        End Sub


        ''' <summary>
        ''' Passes the flags to State in this order: no tax return ID; answer unset or its ISYES
        ''' column not exactly True; country unset or ISNOTUS True; country unset or ISUS True; tax
        ''' return ID present; IsNotValidNationality True; final status True. OrElse short-circuits,
        ''' so SelectedDataRow is read only when a value is selected. With no country selected, both
        ''' country flags are True.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(
                     Not .TaxReturnID.HasValue,
                     Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .CorrespondenceAddressYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES).ExactMatch(True),
                     Not .CorrespondenceCountryIDComboBox.SelectedValue.HasValue OrElse .CorrespondenceCountryIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.Country.Fields.ISNOTUS).ExactMatch(True),
                     Not .CorrespondenceCountryIDComboBox.SelectedValue.HasValue OrElse .CorrespondenceCountryIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.Country.Fields.ISUS).ExactMatch(True),
                     .TaxReturnID.HasValue,
                     .IsNotValidNationality.ExactMatch(True),
                     .TaxReturnStatusID_IsFinal.ExactMatch(True))

            End With

        End Function

        ''' <summary>
        ''' Rebuilds the snapshot and turns it into control permissions in three phases: reset every
        ''' control's state permission, mark controls ReadOnly for each condition that applies, then
        ''' apply the result.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' The snapshot is stored before any permission changes, so CurrentState
                    ' matches the flags used below.
                    _currentState = GetState()

                    ' The reset must come first because the rules below only ever assign ReadOnly.
                    ' Without it, a control made read-only by an earlier pass would stay read-only
                    ' after its condition cleared.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .CorrespondenceAddressYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .CorrespondenceApartmentNoTextBox.ControlPermissions.ResetState()
                    .CorrespondenceCountryIDComboBox.ControlPermissions.ResetState()
                    .CorrespondenceCountyTextBox.ControlPermissions.ResetState()
                    .CorrespondencePostCodeTextBox.ControlPermissions.ResetState()
                    .CorrespondenceStreetAddressTextBox.ControlPermissions.ResetState()
                    .CorrespondenceTownTextBox.ControlPermissions.ResetState()
                    .CorrespondenceUSStateIDComboBox.ControlPermissions.ResetState()


                    ' A control's conditions are separate Ifs, so any one true flag makes it
                    ' read-only and their order does not matter. Nationality and final status lock
                    ' every field and the save button. A non-Yes answer locks the address fields
                    ' but not the answer itself.
                    If _currentState.IsNotValidNationality Then
                        .CorrespondenceAddressYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CorrespondenceAddressYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.CorrespondenceAddressYNAnswerID_IsNotYes Then
                        .CorrespondenceApartmentNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .CorrespondenceApartmentNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CorrespondenceApartmentNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.CorrespondenceAddressYNAnswerID_IsNotYes Then
                        .CorrespondenceCountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .CorrespondenceCountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CorrespondenceCountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.CorrespondenceAddressYNAnswerID_IsNotYes Then
                        .CorrespondenceCountyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' County is locked for a US address and the U.S. state combo for a non-US one.
                    ' With a row whose ISUS is True and ISNOTUS False, only the state is editable.
                    ' With no country selected, both are locked, because GetState passes True for
                    ' both country flags.
                    If _currentState.CorrespondenceCountryID_IsUS Then
                        .CorrespondenceCountyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .CorrespondenceCountyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CorrespondenceCountyTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.CorrespondenceAddressYNAnswerID_IsNotYes Then
                        .CorrespondencePostCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .CorrespondencePostCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CorrespondencePostCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.CorrespondenceAddressYNAnswerID_IsNotYes Then
                        .CorrespondenceStreetAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .CorrespondenceStreetAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CorrespondenceStreetAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.CorrespondenceAddressYNAnswerID_IsNotYes Then
                        .CorrespondenceTownTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .CorrespondenceTownTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CorrespondenceTownTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.CorrespondenceAddressYNAnswerID_IsNotYes Then
                        .CorrespondenceUSStateIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.CorrespondenceCountryID_IsNotUS Then
                        .CorrespondenceUSStateIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .CorrespondenceUSStateIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CorrespondenceUSStateIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' Save is locked only by nationality and final status; its Enabled or Disabled
                    ' modal permission is set separately by Main_RefreshControlPermissions.
                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' Apply runs after all the rules so that each control gets its final combined
                    ' permission. The cancel button is neither reset nor applied here.
                    .CorrespondenceAddressYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CorrespondenceApartmentNoTextBox.ControlPermissions.ApplyPermissionType()
                    .CorrespondenceCountryIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CorrespondenceCountyTextBox.ControlPermissions.ApplyPermissionType()
                    .CorrespondencePostCodeTextBox.ControlPermissions.ApplyPermissionType()
                    .CorrespondenceStreetAddressTextBox.ControlPermissions.ApplyPermissionType()
                    .CorrespondenceTownTextBox.ControlPermissions.ApplyPermissionType()
                    .CorrespondenceUSStateIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Saves only when the button is currently Enabled and the binder's pre-save step returns
        ''' True. After a successful save, the screen closes with OK, reloads the same tax return or
        ''' resets, depending on IsCloseOnSave and IsResetOnSave. This method has no Try block,
        ''' unlike the field handlers, so its exceptions reach the caller.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim success As Boolean = True

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If _cfg.DataBinder.Main_PreSave() Then

                        Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()
                        ' success is never changed from True, so the outcome depends on saveResult
                        ' alone.
                        If saveResult And success Then

                            If _cfg.IsCloseOnSave Then
                                ' Setting DialogResult on a form shown modally closes that form
                                ' with an OK result.
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    ' Clearing IsInitialised and copying TaxReturnID into the
                                    ' spawn parameters makes Refresh load the record that was just
                                    ' saved.
                                    _cfg.IsInitialised = False
                                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If

                        ' The reset path is tested separately from the close check, so with both
                        ' IsCloseOnSave and IsResetOnSave set, the dialog result becomes OK and
                        ' the screen is also refreshed. Unlike the reload path, this path does not
                        ' copy TaxReturnID into the spawn parameters.
                        If (saveResult And success) AndAlso _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If

                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Cancels without any condition: IsDirty is not checked, so unsaved edits are discarded
        ''' without a prompt, and the dialog result is set to Cancel before Close is called.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

    End Class

End Namespace
