' Handles the events of an editor screen that holds two parallel sets of identity fields, one of
' them prefixed Spouse: a type selector, an issue date, an expiry date, an issuing state and a
' number. Every member reads and writes the one Configuration passed to the constructor; its
' Fields, DataBinder and abort flag are the state they share. An edit marks the binder dirty and
' calls Main_RefreshControlPermissions, which sets the save and cancel buttons from that flag. A
' change of identity type also runs RefreshState, which takes a State snapshot from GetState and
' hides dependent fields. Saving runs the binder's PreSave and Save, then closes the dialog or
' reinitialises the screen, and handler failures are routed through the abort flag to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_StateFilingIdentity.Editor
''' <summary>
''' Holds no screen data of its own beyond the last State snapshot; every other value is read from
''' or written to the configuration's Fields and DataBinder, so it must be built with a
''' configuration whose fields are already in place before any handler runs.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen context, set once in the constructor and never replaced; all handlers,
    ''' permission logic and save or cancel paths go through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot written only by RefreshState; it stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Exposes the last snapshot for read-only use within the assembly; it is not recomputed on
    ''' read, so it can lag behind field edits made after the latest RefreshState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Stores the configuration only; no permissions or state are computed here, so RefreshState
    ''' and Main_RefreshControlPermissions must be called later to put the controls into their first
    ''' state.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Maps function keys and Alt shortcuts to navigation and to the save and cancel buttons;
    ''' unmatched keys fall through every branch and do nothing.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The With block lets the Alt branches use the short dotted form for _cfg members; the
        ' other branches name _cfg in full and reach the same object.
        With _cfg
            Try
                ' F7 and F8 both move focus away from the active control and differ only in the
                ' direction flag passed, False for F7 and True for F8.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 only highlights the save button and runs no save; the save itself is
                    ' reached through Alt+S or a click.
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' The permission is checked before focus moves, so a save button that is
                    ' hidden or read only takes neither the focus nor the click;
                    ' MainSaveButton_Click repeats the same test.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        ' The click handler is called directly with Nothing for sender and e; this
                        ' is fine because it reads neither argument.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' As with save, cancel only runs when the cancel button is enabled;
                    ' Main_RefreshControlPermissions always sets its modal permission to Enabled,
                    ' so in practice the state layer decides.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        ' CancelButton_Click closes the dialog form, so no code after this call in
                        ' the handler should rely on the screen still being open.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs whether or not this call threw, so an abort flag already set by an
                ' earlier step also sends the screen to ScreenCriticalError here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Same pattern as the other value handlers: mark the binder dirty so save becomes possible,
    ''' then refresh the save and cancel buttons. RefreshState is not called because GetState reads
    ''' no date, state or number field.
    ''' </summary>
    Public Sub IdentityExpiryDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Issue date edits follow the expiry date handler: dirty flag, then button refresh, with no
    ''' change to field visibility.
    ''' </summary>
    Public Sub IdentityIssueDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' The issuing state choice does not feed GetState, so only the dirty flag and the button
    ''' permissions change.
    ''' </summary>
    Public Sub IdentityIssuingUSStateIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs on every text change, so each keystroke sets IsDirty and recomputes the save and cancel
    ''' buttons; repeated keystrokes leave the result unchanged.
    ''' </summary>
    Public Sub IdentityNoTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' A new identity type makes the four dependent values meaningless, so they are cleared before
    ''' visibility is recomputed for the new type.
    ''' </summary>
    Public Sub IdentityTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                ' Each pair of tests covers both outcomes of HasValue and assigns Nothing in both,
                ' so the dependent field is cleared whether a type was chosen or removed.
                If Not .IdentityTypeIDComboBox.SelectedValue.HasValue Then .IdentityExpiryDateDatePicker.Value = Nothing
                If .IdentityTypeIDComboBox.SelectedValue.HasValue Then .IdentityExpiryDateDatePicker.Value = Nothing

                If Not .IdentityTypeIDComboBox.SelectedValue.HasValue Then .IdentityIssueDateDatePicker.Value = Nothing
                If .IdentityTypeIDComboBox.SelectedValue.HasValue Then .IdentityIssueDateDatePicker.Value = Nothing

                If Not .IdentityTypeIDComboBox.SelectedValue.HasValue Then .IdentityIssuingUSStateIDComboBox.SelectedValue = Nothing
                If .IdentityTypeIDComboBox.SelectedValue.HasValue Then .IdentityIssuingUSStateIDComboBox.SelectedValue = Nothing

                If Not .IdentityTypeIDComboBox.SelectedValue.HasValue Then .IdentityNoTextBox.Value = Nothing
                If .IdentityTypeIDComboBox.SelectedValue.HasValue Then .IdentityNoTextBox.Value = Nothing

                ' Dirty is set after the clears so that the refresh that follows sees the screen
                ' as changed even when every dependent field was already empty.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

                ' Runs last so GetState reads the new selection; for example, picking a type whose
                ' row has ISNOIDENTIFICATION True makes the type flag True and hides the four
                ' taxpayer fields while the selector stays visible.
                RefreshState()

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Spouse expiry date edits mirror the taxpayer handler: they mark the binder dirty and refresh
    ''' the buttons, with no visibility change.
    ''' </summary>
    Public Sub SpouseIdentityExpiryDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Same as the taxpayer issue date handler: no State input depends on this value.
    ''' </summary>
    Public Sub SpouseIdentityIssueDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Changing the spouse issuing state only marks the binder dirty and refreshes the buttons.
    ''' </summary>
    Public Sub SpouseIdentityIssuingUSStateIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Each keystroke in the spouse number marks the binder dirty and recomputes the buttons, as
    ''' the taxpayer number handler does.
    ''' </summary>
    Public Sub SpouseIdentityNoTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Mirrors the taxpayer type handler for the spouse fields: clear the four dependents whatever
    ''' the new selection is, mark dirty, refresh the buttons, then recompute visibility from the
    ''' spouse type's ISNOIDENTIFICATION flag.
    ''' </summary>
    Public Sub SpouseIdentityTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                If Not .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue Then .SpouseIdentityExpiryDateDatePicker.Value = Nothing
                If .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue Then .SpouseIdentityExpiryDateDatePicker.Value = Nothing

                If Not .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue Then .SpouseIdentityIssueDateDatePicker.Value = Nothing
                If .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue Then .SpouseIdentityIssueDateDatePicker.Value = Nothing

                If Not .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue Then .SpouseIdentityIssuingUSStateIDComboBox.SelectedValue = Nothing
                If .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue Then .SpouseIdentityIssuingUSStateIDComboBox.SelectedValue = Nothing

                If Not .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue Then .SpouseIdentityNoTextBox.Value = Nothing
                If .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue Then .SpouseIdentityNoTextBox.Value = Nothing

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

                ' Recomputes every flag, not only the spouse ones, so taxpayer visibility is also
                ' re-evaluated from the current fields.
                RefreshState()

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Sets only the modal layer of the save and cancel buttons, from IsDirty alone; neither
    ''' optional parameter is read, so callers may pass anything.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

            ' The Static local keeps its value across calls to this method, and the value is
            ' shared by all instances of the class.
            Static prevMainScreenIsDirty As Boolean
            ' Fixed to True, so the save button's Enabled state in the test below depends on
            ' isDirty alone.
            Dim isCompositeUserControlScreen As Boolean = True
            If isDirty <> prevMainScreenIsDirty Then prevMainScreenIsDirty = isDirty

            ' Example: after one keystroke in a number box IsDirty is True and save becomes
            ' Enabled; on a freshly loaded screen it is False and save is ReadOnly.
            If isDirty AndAlso isCompositeUserControlScreen Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
            End If

            If Not isDirty Then
                ' With no pending edits the cancel button gets its default caption back; once
                ' dirty it shows "&Cancel", where the ampersand marks C as the mnemonic, matching
                ' the Alt+C shortcut in KeyDown.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is always enabled at the modal level, so the user can leave the screen dirty
            ' or not.
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        End With
    End Sub

    ''' <summary>
    ''' Builds a fresh State from the current field values each time it is called; the arguments are
    ''' positional, so their order must match the State constructor.
    ''' </summary>
    Protected Function GetState() As State
        ' ExactMatch is compared with an explicit True or False, so a flag that is neither of
        ' these gives False. OrElse skips SelectedDataRow when no type is selected, so an empty
        ' selector yields True without reading a row; a selected row whose ISNOIDENTIFICATION is
        ' False yields False. The last argument is True only when VersionNo matches 1.
        With _cfg.Fields
            Return New State( _
             .TaxReturnID Is Nothing _
            , .TaxReturnID IsNot Nothing _
            , GeneralHelpers.ExactMatch(.HasStateFilingIdentity_IsAllSpouse, False) _
            , GeneralHelpers.ExactMatch(.HasStateFilingIdentity_IsAllTaxPayer, False) _
            , Not .IdentityTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.IdentityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.IdentityType.Fields.ISNOIDENTIFICATION), True) _
            , GeneralHelpers.ExactMatch(.IsNotValidNationality, True) _
            , Not .SpouseIdentityTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.SpouseIdentityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.IdentityType.Fields.ISNOIDENTIFICATION), True) _
            , GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True) _
            , GeneralHelpers.ExactMatch(.VersionNo, 1) _
            )
        End With
    End Function

    ''' <summary>
    ''' Applies visibility in three phases: clear earlier state permissions, set Hidden where a flag
    ''' calls for it, then apply. Resetting first stops a field hidden under an older snapshot from
    ''' staying hidden once its flag has cleared.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields

                ' The snapshot is stored before it is used, so CurrentState matches what this pass
                ' applied.
                _currentState = GetState()

                ' The cancel button is not reset or applied here; only the modal layer set in
                ' Main_RefreshControlPermissions governs it.
                .MainSaveButton.ControlPermissions.ResetState()

                .IdentityExpiryDateDatePicker.ControlPermissions.ResetState()
                .IdentityIssueDateDatePicker.ControlPermissions.ResetState()
                .IdentityIssuingUSStateIDComboBox.ControlPermissions.ResetState()
                .IdentityNoTextBox.ControlPermissions.ResetState()
                .IdentityTypeIDComboBox.ControlPermissions.ResetState()
                .SpouseIdentityExpiryDateDatePicker.ControlPermissions.ResetState()
                .SpouseIdentityIssueDateDatePicker.ControlPermissions.ResetState()
                .SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.ResetState()
                .SpouseIdentityNoTextBox.ControlPermissions.ResetState()
                .SpouseIdentityTypeIDComboBox.ControlPermissions.ResetState()
                ' Each flag can only set Hidden and none sets it back, so the rules act as a
                ' logical OR and their order does not matter; for example, a final return hides
                ' all these fields whatever the identity type.
                If _currentState.HasNoStateFilingIdentity_IsAllTaxPayer Then .IdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IdentityTypeID_IsNoIdentification Then .IdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .IdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .IdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .IdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.HasNoStateFilingIdentity_IsAllTaxPayer Then .IdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IdentityTypeID_IsNoIdentification Then .IdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .IdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .IdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .IdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.HasNoStateFilingIdentity_IsAllTaxPayer Then .IdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IdentityTypeID_IsNoIdentification Then .IdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .IdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .IdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .IdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.HasNoStateFilingIdentity_IsAllTaxPayer Then .IdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IdentityTypeID_IsNoIdentification Then .IdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .IdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .IdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .IdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The type selector is not hidden by its own no-identification flag, so it stays
                ' visible and the user can still choose another type.
                If _currentState.HasNoStateFilingIdentity_IsAllTaxPayer Then .IdentityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .IdentityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .IdentityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .IdentityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' Spouse fields are governed by the spouse flags plus the shared nationality,
                ' final and version flags; the taxpayer type flags play no part here.
                If _currentState.HasNoStateFilingIdentity_IsAllSpouse Then .SpouseIdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .SpouseIdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.SpouseIdentityTypeID_IsNoIdentification Then .SpouseIdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .SpouseIdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .SpouseIdentityExpiryDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.HasNoStateFilingIdentity_IsAllSpouse Then .SpouseIdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .SpouseIdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.SpouseIdentityTypeID_IsNoIdentification Then .SpouseIdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .SpouseIdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .SpouseIdentityIssueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.HasNoStateFilingIdentity_IsAllSpouse Then .SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.SpouseIdentityTypeID_IsNoIdentification Then .SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.HasNoStateFilingIdentity_IsAllSpouse Then .SpouseIdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .SpouseIdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.SpouseIdentityTypeID_IsNoIdentification Then .SpouseIdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .SpouseIdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .SpouseIdentityNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' As on the taxpayer side, the spouse type selector ignores the spouse
                ' no-identification flag.
                If _currentState.HasNoStateFilingIdentity_IsAllSpouse Then .SpouseIdentityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.IsNotValidNationality Then .SpouseIdentityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .SpouseIdentityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .SpouseIdentityTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' Save is hidden only by the three shared flags; it does not react to either
                ' identity type or to the two filing identity flags.
                If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                If _currentState.VersionNoEquals1 Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' Nothing takes visible effect until ApplyPermissionType runs, so every control
                ' whose state was reset must also be applied here or it keeps a stale display.
                .IdentityExpiryDateDatePicker.ControlPermissions.ApplyPermissionType()
                .IdentityIssueDateDatePicker.ControlPermissions.ApplyPermissionType()
                .IdentityIssuingUSStateIDComboBox.ControlPermissions.ApplyPermissionType()
                .IdentityNoTextBox.ControlPermissions.ApplyPermissionType()
                .IdentityTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseIdentityExpiryDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseIdentityIssueDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseIdentityNoTextBox.ControlPermissions.ApplyPermissionType()
                .SpouseIdentityTypeIDComboBox.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The enabled check repeats the one in KeyDown because a button click reaches this method
    ''' without going through it.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim returnVal As Boolean = True
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                ' Main_Save is called only when Main_PreSave returns True; a False from PreSave
                ' leaves the screen as it is and dirty.
                If _cfg.DataBinder.Main_PreSave() Then
                    Dim result As Boolean = _cfg.DataBinder.Main_Save()
                    ' returnVal is set to True and never changed, so this test depends on result
                    ' alone.
                    If result And returnVal Then
                        ' Close-on-save ends the dialog with OK. Otherwise, when reset is off, the
                        ' screen is reinitialised around the same TaxReturnID, carried through
                        ' SpawnParameters, so the reload shows the saved record.
                        If _cfg.IsCloseOnSave Then
                            DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                        ElseIf _cfg.IsResetOnSave = False Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If
                    ' Separate from the branch above: with reset on, the screen is reinitialised
                    ' without carrying the TaxReturnID, and this also runs when close-on-save has
                    ' already set the dialog result.
                    If result And returnVal AndAlso _cfg.IsResetOnSave Then _cfg.IsInitialised = False : _cfg.Refresh()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Ends the dialog with Cancel and closes it whatever IsDirty says; pending edits are not
    ''' passed to the binder.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
            DirectCast(_cfg.DialogForm, Form).Close()
        End With
    End Sub

End Class

End Namespace
