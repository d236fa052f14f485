' Runs the editor screen for one gift record attached to a tax return, reacting to key presses,
' field edits and the Save, Cancel and Delete buttons. Field edits set the data binder's dirty
' flag and then re-run Main_RefreshControlPermissions. That method uses Main_IsValid and the dirty
' flag to set each button's modal permission. RefreshState takes a State snapshot from the fields
' and lookup rows, then resets, restricts and applies each control's state permission. Most
' handlers send failures to SetAbortAndClose and then call ScreenCriticalError when the abort flag
' is set.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security

Namespace TaxGift_FromPerson.Editor
    ''' <summary>
    ''' Holds no screen data of its own; all fields, controls and the data binder are reached
    ''' through the shared configuration object.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Assigned only by RefreshState, so it stays Nothing until RefreshState has run once.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' F7 and F8 move focus from the active control, passing False and True respectively to
        ''' SelectNextControl. F11 and F12 only highlight a button. Alt+S and Alt+C act only when
        ''' the button is currently Editable. They call the click handlers with Nothing for sender
        ''' and args, so those handlers must not read either parameter.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' MainSaveButton_Click repeats this Editable check, so the save is guarded
                        ' both here and there.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' ScreenDataException carries parameter text and a user-facing message; any other
                ' exception is passed on by itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally block tests the flag even when nothing was thrown, so an abort flag
                ' set during this call by a called method is also reported here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Reads three values from the selected tax return, making one TaxReturn_Simple.Get call
        ''' per value. With no tax return, they fall back to False, False and Nothing. GetState uses
        ''' all three, but this handler does not call RefreshState, so permissions pick up the new
        ''' values only on a later refresh.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .TaxReturnID IsNot Nothing Then
                        .InclSpouse_IsNo = DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)
                    Else
                        .InclSpouse_IsNo = False
                    End If

                    If .TaxReturnID IsNot Nothing Then
                        .TaxReturnStatusID_IsFinal = DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
                    Else
                        .TaxReturnStatusID_IsFinal = False
                    End If

                    If .TaxReturnID IsNot Nothing Then
                        ' VersionNo is nullable; GetState turns it into the VersionNoEquals1 flag,
                        ' which can make the TSJ type combo read-only.
                        .VersionNo = DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO)
                    Else
                        .VersionNo = Nothing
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
        ''' Currency affects no State flag, so only the button permissions are refreshed here and
        ''' RefreshState is not called.
        ''' </summary>
        Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                ' IsDirty must be set before the refresh below, because
                ' Main_RefreshControlPermissions reads it to decide whether Save is enabled.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Gift amount is required by Main_IsValid, so clearing it makes Save Selectable on this
        ''' refresh even though the data is dirty.
        ''' </summary>
        Public Sub GiftAmtTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Gift date is a required field in Main_IsValid; this follows the same dirty-then-refresh
        ''' order as the currency handler.
        ''' </summary>
        Public Sub GiftDateDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Gift description is required by Main_IsValid, so an empty value keeps Save from becoming
        ''' Editable.
        ''' </summary>
        Public Sub GiftDescTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Main_IsValid does not check the gift reason, so editing it changes Save only by making
        ''' the data dirty.
        ''' </summary>
        Public Sub GiftReasonTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' The gift to/from text is required by Main_IsValid and follows the same
        ''' dirty-then-refresh pattern.
        ''' </summary>
        Public Sub GiftToFromTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Other-relationship text is required only while TaxRelationshipID_IsOther is True, so its
        ''' effect on Save depends on the selected relationship.
        ''' </summary>
        Public Sub OtherRelationshipTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' This is the only field handler that also calls RefreshState, because the chosen
        ''' relationship decides whether the other-relationship text box is read-only.
        ''' TaxRelationshipID_IsOther is set before Main_RefreshControlPermissions runs, so
        ''' Main_IsValid sees the new flag.
        ''' </summary>
        Public Sub TaxRelationshipIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .TaxRelationshipIDComboBox.SelectedValue Is Nothing Then .OtherRelationshipTextTextBox.Value = Nothing

                    If .TaxRelationshipIDComboBox.SelectedValue Is Nothing Then .OtherRelationshipTextTextBox.Value = Nothing

                    If .TaxRelationshipIDComboBox.SelectedValue IsNot Nothing Then
                        ' Looks up the ISOTHER column of the selected relationship row; with no
                        ' selection the flag is forced to False instead.
                        .TaxRelationshipID_IsOther = DataLayer.TaxRelationship.Get(.TaxRelationshipIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(TaxRelationship.Fields.ISOTHER)
                    Else
                        .TaxRelationshipID_IsOther = False
                    End If
                End With
                ' The label caption is refreshed by calling the handler directly once the IsOther
                ' flag has been updated.
                TaxRelationshipID_IsOther_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
                ' GetState reads ISOTHER from the combo's SelectedDataRow instead of the
                ' TaxRelationshipID_IsOther field, so both sources must agree.
                RefreshState()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' TSJ type is required by Main_IsValid; its read-only rules come from RefreshState, which
        ''' this handler does not call.
        ''' </summary>
        Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Programmatic)
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' The trailing asterisk marks the field as required, matching the rule in Main_IsValid
        ''' that demands this text when IsOther is True.
        ''' </summary>
        Public Sub TaxRelationshipID_IsOther_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .TaxRelationshipID_IsOther = True Then
                        .OtherRelationshipTextTextBox_Label.Caption = "Other Relationship: *"
                    Else
                        .OtherRelationshipTextTextBox_Label.Caption = "Other Relationship: "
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
        ''' Sets only the modal permission layer; RefreshState separately sets the state layer on
        ''' the same buttons. Save is Editable only when the data is dirty and valid. Cancel is
        ''' always Editable, with its caption switched between "&amp;Cancel" and its default. Delete
        ''' is Editable only once TaxGiftID exists. Example: a new record with every required field
        ''' filled and IsDirty True gives Save Editable and Delete Selectable.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            Static previousDataChanged As Boolean

            With _cfg.Fields
                Dim dataChanged As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True
                If Not Main_IsValid() Then
                    isValid = False
                End If

                If dataChanged <> previousDataChanged Then
                    previousDataChanged = dataChanged
                End If

                ' Main Save Button
                If dataChanged AndAlso isValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If

                'Main Cancel Button
                If dataChanged = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

                ' Main Delete Button
                If .TaxGiftID IsNot Nothing Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Selectable
                End If
            End With
        End Sub
        ''' <summary>
        ''' Returns False at the first missing value, checking them in a fixed order; only Nothing
        ''' counts as missing here. The other-relationship text is required only when IsOther is
        ''' True, and the gift reason is never checked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .TaxReturnID Is Nothing Then
                    Return False
                ElseIf .CurrencyIDComboBox.SelectedValue Is Nothing Then
                    Return False
                ElseIf .GiftAmtTextBox.Value Is Nothing Then
                    Return False
                ElseIf .GiftDateDatePicker.Value Is Nothing Then
                    Return False
                ElseIf .GiftDescTextBox.Value Is Nothing Then
                    Return False
                ElseIf .GiftToFromTextTextBox.Value Is Nothing Then
                    Return False
                ElseIf (.TaxRelationshipID_IsOther = True AndAlso .OtherRelationshipTextTextBox.Value Is Nothing) Then
                    Return False
                ElseIf .TaxRelationshipIDComboBox.SelectedValue Is Nothing Then
                    Return False
                ElseIf .TSJTypeIDComboBox.SelectedValue Is Nothing Then
                    Return False
                End If
            End With
            Return True
        End Function

        ''' <summary>
        ''' Arguments are positional and must stay in the State constructor's order. They are: new
        ''' record, existing record, InclSpouse_IsNo, relationship-is-not-other, final status, and
        ''' version number 1. OrElse keeps SelectedDataRow from being read when no relationship is
        ''' selected, and in that case the record counts as not "other".
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(.TaxGiftID Is Nothing, .TaxGiftID IsNot Nothing, GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True), .TaxRelationshipIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.TaxRelationshipIDComboBox.SelectedDataRow.Field(Of Boolean)(TaxRelationship.Fields.ISOTHER), True), GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True), GeneralHelpers.ExactMatch(.VersionNo, 1))
            End With
        End Function
        ''' <summary>
        ''' Uses three passes: reset every control's state permission, mark controls ReadOnly where
        ''' a State flag applies, then apply. The rules only ever set ReadOnly, so several rules on
        ''' one control combine as OR. For example, TSJ type becomes read-only if the spouse is
        ''' excluded, the return is final, or the version is 1. Without the reset pass, an earlier
        ''' ReadOnly would remain after the state changed back.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Assigns the backing field of the read-only CurrentState property, which this
                    ' class alone can write.
                    _CurrentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .CurrencyIDComboBox.ControlPermissions.ResetState()
                    .GiftAmtTextBox.ControlPermissions.ResetState()
                    .GiftDateDatePicker.ControlPermissions.ResetState()
                    .GiftDescTextBox.ControlPermissions.ResetState()
                    .GiftReasonTextTextBox.ControlPermissions.ResetState()
                    .GiftToFromTextTextBox.ControlPermissions.ResetState()
                    .OtherRelationshipTextTextBox.ControlPermissions.ResetState()
                    .TaxRelationshipIDComboBox.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .GiftAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .GiftDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .GiftDescTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .GiftReasonTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .GiftToFromTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    ' With no relationship selected, or a non-other one, the other-relationship
                    ' box is locked; the text itself is cleared only when the combo has no
                    ' selection.
                    If _CurrentState.TaxRelationshipID_IsNotOther Then
                        .OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .TaxRelationshipIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.InclSpouse_IsNo Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _CurrentState.VersionNoEquals1 Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    ' A final tax return also blocks Save and Delete at the state layer, on top of
                    ' the dirty and valid checks made in Main_RefreshControlPermissions.
                    If _CurrentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    ' No state change reaches the controls until ApplyPermissionType runs, so this
                    ' pass must come after every rule above.
                    .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                    .GiftAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .GiftDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .GiftDescTextBox.ControlPermissions.ApplyPermissionType()
                    .GiftReasonTextTextBox.ControlPermissions.ApplyPermissionType()
                    .GiftToFromTextTextBox.ControlPermissions.ApplyPermissionType()
                    .OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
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
        ''' <summary>
        ''' The Editable test short-circuits before Main_PreSave, so PreSave runs only for an
        ''' enabled button, and Main_Save runs only if PreSave returns True. On success there are
        ''' three outcomes. Close-on-save returns OK to the dialog. Otherwise, unless reset-on-save
        ''' is set, the screen is reinitialised around the current TaxGiftID. Reset-on-save
        ''' refreshes without setting an ID. There is no Try block here, so exceptions reach the
        ''' caller; through Alt+S they land in KeyDown's handlers.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
            Dim proceed As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso _cfg.DataBinder.Main_PreSave() Then
                    Dim success As Boolean = _cfg.DataBinder.Main_Save()
                    If success And proceed Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK

                        ElseIf _cfg.IsResetOnSave = False Then
                            _cfg.IsInitialised = False
                            ' Copying TaxGiftID into the spawn parameters before Refresh makes the
                            ' reinitialised screen load this record instead of starting a blank
                            ' one.
                            _cfg.SpawnParameters.TaxGiftID = .TaxGiftID

                            _cfg.Refresh()
                        End If
                    End If
                    ' This check is separate from the If/ElseIf above, so when both close-on-save
                    ' and reset-on-save are set, the screen is still refreshed after DialogResult
                    ' is assigned.
                    If (success And proceed) AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False

                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Closes with a Cancel result straight away; unsaved edits are dropped without any prompt
        ''' in this method.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields

                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

        ''' <summary>
        ''' Asks for a Yes/No confirmation and sets OK only when DataBinder.Delete returns True. If
        ''' the user answers No or the delete fails, the dialog stays open. The method does not
        ''' check the Delete button's permission itself.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    If _cfg.DataBinder.Delete Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub

    End Class
End Namespace
