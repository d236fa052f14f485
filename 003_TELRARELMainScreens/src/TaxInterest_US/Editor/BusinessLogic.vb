' Drives a tax-interest editing screen by reacting to keys and control changes and keeping the
' Save, Cancel and Delete buttons and the input controls in step with the data. All state is
' reached through the Configuration held in _cfg, which supplies the form Fields, the DataBinder,
' CustomMethods and the dialog. A field change usually marks the binder dirty and then calls
' Main_RefreshControlPermissions, which uses Main_IsValid to set each button's modal permission.
' RefreshState builds a State snapshot with GetState and then sets each control's state
' permission. Most handlers send any exception to SetAbortAndClose, and their Finally block calls
' the main form's ScreenCriticalError once the abort flag is set.
Option Explicit On

Imports RalnoRo

Namespace TaxInterest_US.Editor

    ''' <summary>
    ''' Keeps no data of its own except _cfg and the CurrentState snapshot, which RefreshState
    ''' replaces each time it runs.
    ''' </summary>
    Public Class BusinessLogic


#Region "Constructor"

        ''' <summary>
        ''' Set once in the constructor and read by every member, so Fields, DataBinder and the
        ''' dialog always come from this one Configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)

            ' Save a reference to the Configuration object which will be used to access the DataBinder and CustomMethods classes.

            _cfg = config

        End Sub

#End Region

#Region "Form Control Event Code"
        'BEGIN_FORM_CONTROL_EVENT_CODE
        Friend ReadOnly Property CurrentState As State

        ''' <summary>
        ''' F7 and F8 move focus, and F12 and F11 only highlight a button. Alt+S and Alt+C select
        ''' the button and call its click handler directly, but only when that button's current
        ''' permission is Allow, so a button the permissions have blocked cannot be pressed from the
        ''' keyboard.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try
                With _cfg
                    ' Handle special shortcut keyboard functionality.
                    If e.KeyCode = Keys.F7 Then

                        ' Moves backward from whichever control is active on the screen; F8 below
                        ' moves forward.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, forward:=False)
                        ' Previous control

                    ElseIf e.KeyCode = Keys.F8 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, forward:=True)
                        ' Next control

                    ElseIf e.KeyCode = Keys.F12 Then

                        ' Save
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        ' Alt+S = Save
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow Then
                            _cfg.Fields.MainSaveButton.Select()
                            ' Goes through _cfg.BusinessLogic with a null sender and args, which
                            ' MainSaveButton_Click never reads; that handler also checks the Allow
                            ' permission again before saving.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        ' Cancel
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        ' Alt+C = Cancel
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow Then
                            _cfg.Fields.MainCancelButton.Select()
                            ' CancelButton_Click sets DialogResult to Cancel and closes the dialog
                            ' with no dirty check.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If


                    End If
                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                ' A ScreenDataException passes on its own message, parameter text and user
                ' message, while any other exception is recorded with only the exception object.
                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                ' Runs after either catch, and also on a normal exit if the abort flag was already
                ' set, so a screen marked for abort always reaches ScreenCriticalError.
                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Loads three values from the chosen tax return that GetState and the permission rules
        ''' depend on. With no TaxReturnID the two booleans fall back to False and VersionNo to
        ''' Nothing.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    If .TaxReturnID IsNot Nothing Then

                        ' Each of the three blocks calls TaxReturn_Simple.Get again with the same
                        ' ID, so one change looks up the record three times, once for each column
                        ' read.
                        .InclSpouse_IsNo = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, exceptionOnNull:=True)
                    Else

                        .InclSpouse_IsNo = False

                    End If


                    If .TaxReturnID IsNot Nothing Then

                        .TaxReturnStatusID_IsFinal = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, exceptionOnNull:=True)
                    Else

                        .TaxReturnStatusID_IsFinal = False

                    End If


                    If .TaxReturnID IsNot Nothing Then

                        ' Read as Integer? and kept nullable; GetState tests it against 4 with
                        ' GreaterThanOrEqual and against 1 with ExactMatch.
                        .VersionNo = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, exceptionOnNull:=True)
                    Else

                        .VersionNo = Nothing

                    End If

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub BankAccountNoTextBox_TextChanged(sender As Object, e As EventArgs)
            ' Provided to trigger the DataBinder.IsDirty flag
            ' and refresh relevant permissions.
            ' Some calculated fields might also be updated in these events.

            Try
                With _cfg.Fields

                    ' IsDirty must be set before the refresh, because
                    ' Main_RefreshControlPermissions reads it to decide whether Save is allowed
                    ' and which Cancel caption to show.
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.TextChanged)

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub BankNameTextBox_TextChanged(sender As Object, e As EventArgs)
            ' Provided to trigger the DataBinder.IsDirty flag
            ' and refresh relevant permissions.
            ' Some calculated fields might also be updated in these events.

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.TextChanged)

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub Form1099YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            ' Provided to trigger the DataBinder.IsDirty flag
            ' and refresh relevant permissions.
            ' Some calculated fields might also be updated in these events.

            Try
                With _cfg.Fields

                    ' The Is Nothing and IsNot Nothing tests on the next four blocks together
                    ' clear both amount boxes on every selection change, including when the
                    ' selection is removed.
                    If .Form1099YNAnswerIDComboBox.SelectedValue Is Nothing Then

                        .InterestAmtTextBox.Value = Nothing

                    End If

                    If .Form1099YNAnswerIDComboBox.SelectedValue IsNot Nothing Then

                        .InterestAmtTextBox.Value = Nothing

                    End If

                    If .Form1099YNAnswerIDComboBox.SelectedValue Is Nothing Then

                        .TaxAmtTextBox.Value = Nothing

                    End If

                    If .Form1099YNAnswerIDComboBox.SelectedValue IsNot Nothing Then

                        .TaxAmtTextBox.Value = Nothing

                    End If


                    If .Form1099YNAnswerIDComboBox.SelectedValue IsNot Nothing Then

                        ' Looks up the YNAnswer row for the selected value and reads its ISNOTYES
                        ' column; with nothing selected the flag is False.
                        .Form1099YNAnswerID_IsNotYes = Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, .Form1099YNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISNOTYES, exceptionOnNull:=True)
                    Else

                        .Form1099YNAnswerID_IsNotYes = False

                    End If


                    ' Called directly so the interest label's required marker follows the new flag
                    ' at once, before validity is checked again.
                    Call Form1099YNAnswerID_IsNotYes_TextChanged(sender, e)

                    _cfg.DataBinder.IsDirty = True
                    ' Main_IsValid, which this calls, reads the IsNotYes flag set above, so the
                    ' flag has to be updated before Save's permission is recalculated.
                    Call Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.TextChanged)

                    ' This is the only field handler that reruns RefreshState, because the combo's
                    ' selected row feeds the answer/version flag in GetState that locks or unlocks
                    ' both amount boxes.
                    RefreshState()

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub InterestAmtTextBox_TextChanged(sender As Object, e As EventArgs)
            ' Provided to trigger the DataBinder.IsDirty flag
            ' and refresh relevant permissions.
            ' Some calculated fields might also be updated in these events.

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.TextChanged)

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub TaxAmtTextBox_TextChanged(sender As Object, e As EventArgs)
            ' Provided to trigger the DataBinder.IsDirty flag
            ' and refresh relevant permissions.
            ' Some calculated fields might also be updated in these events.

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.TextChanged)

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            ' Provided to trigger the DataBinder.IsDirty flag
            ' and refresh relevant permissions.
            ' Some calculated fields might also be updated in these events.

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.TextChanged)

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub


        ''' <summary>
        ''' Adds an asterisk to the interest label exactly when Main_IsValid requires an interest
        ''' amount. For example, IsNotYes True gives "Interest Amt (USD): *", while False or Nothing
        ''' gives the plain caption.
        ''' </summary>
        Public Sub Form1099YNAnswerID_IsNotYes_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    If .Form1099YNAnswerID_IsNotYes IsNot Nothing AndAlso .Form1099YNAnswerID_IsNotYes Then
                        .InterestAmtTextBox_Label.Caption = "Interest Amt (USD): " & "*"
                    Else
                        .InterestAmtTextBox_Label.Caption = "Interest Amt (USD): "
                    End If

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        'END_FORM_CONTROL_EVENT_CODE
#End Region
#Region "CustomMethod Event Code"
        'BEGIN_CUSTOM_METHOD_EVENT_CODE
        Public Sub BankAccountNoTextBox_Validated(sender As Object, e As EventArgs)

            ' Runs the custom validation only when HasTextChanged is true, then calls
            ' ResetPrevText so the next Validated event with no edit skips it. A result flagged as
            ' a screen data exception is rethrown into the catch below; in that case ResetPrevText
            ' is skipped.
            Try
                With _cfg.Fields

                    If .BankAccountNoTextBox.HasTextChanged Then

                        _cfg.CustomMethodResult = _cfg.CustomMethods.BankAccountNoTextBox_Validated(sender, e)

                        If _cfg.CustomMethodResult.IsScreenDataException = True Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)

                        ' The message box only appears for results that are not thrown, because
                        ' the throw on the line above leaves the block first.
                        If _cfg.CustomMethodResult.HasMessage = True Then WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                        .BankAccountNoTextBox.ResetPrevText()
                    End If

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        'END_CUSTOM_METHOD_EVENT_CODE
#End Region
#Region "Base Class Override Code"
        'BEGIN_BASE_CLASS_OVERRIDE_CODE
        Public Sub Main_RefreshControlPermissions(userInteractionType As WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields

                Static isDirty As Boolean

                Dim tmp_IsDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Starts True and becomes False only when Main_IsValid fails, so from here on it
                ' carries the form's validity.
                Dim tmp_HasModalChange As Boolean = True

                ' Has something changed?

                If Main_IsValid() = False Then tmp_HasModalChange = False


                If tmp_IsDirty <> isDirty Then
                    isDirty = tmp_IsDirty
                End If

                ' MainSaveButton
                If tmp_IsDirty AndAlso Not tmp_HasModalChange = False Then
                    ' Save is allowed only when the binder is dirty and the form is valid. For
                    ' example, a dirty form with an empty bank name gives Disable, and a valid
                    ' form with no changes also gives Disable.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disable
                End If

                ' MainCancelButton
                If tmp_IsDirty = False Then
                    ' A clean form gets the button's default caption back, and a dirty one shows
                    ' "&Cancel" with C as its access key; Cancel is allowed at the modal level in
                    ' both cases.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow

                ' MainDeleteButton
                If .TaxInterestID IsNot Nothing Then
                    ' Delete needs a loaded record: TaxInterestID is Nothing exactly when GetState
                    ' reports Add, so Delete is disabled while adding.
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allow

                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disable
                End If


            End With

        End Sub

        ''' <summary>
        ''' Checks the required fields in order and returns False at the first one that is missing:
        ''' tax return, bank name, 1099 answer, an interest amount when IsNotYes is True, then TSJ
        ''' type. Bank account number and tax amount are never checked, so both can be empty on a
        ''' valid form.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields

                If .TaxReturnID Is Nothing Then Return False
                If .BankNameTextBox.Value Is Nothing Then Return False
                If .Form1099YNAnswerIDComboBox.SelectedValue Is Nothing Then Return False
                If Not .Form1099YNAnswerID_IsNotYes Is Nothing AndAlso .Form1099YNAnswerID_IsNotYes Then

                    If .InterestAmtTextBox.Value Is Nothing Then Return False

                End If


                If .TSJTypeIDComboBox.SelectedValue Is Nothing Then Return False

            End With
            Return True

        End Function

        'END_BASE_CLASS_OVERRIDE_CODE
#End Region
#Region "State Code"
        'BEGIN_STATE_CODE
        Protected Function GetState() As State
            With _cfg.Fields

                ' Add and Edit are exact opposites, both decided only by whether TaxInterestID is
                ' set.
                Dim tmp_Add As Boolean = .TaxInterestID Is Nothing

                Dim tmp_Edit As Boolean = .TaxInterestID IsNot Nothing

                ' True when (no answer is selected, or the selected row's ISNO is not an exact
                ' match of True) and VersionNo is at least 4. For example, VersionNo 5 with ISNO
                ' False gives True, VersionNo 3 gives False, and ISNO True gives False. OrElse
                ' keeps SelectedDataRow from being read when nothing is selected.
                Dim _Form1099YNAnswerID_IsNotNo_VersionGreaterEqualTo4 As Boolean = (.Form1099YNAnswerIDComboBox.SelectedValue Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(.Form1099YNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISNO), True) = False) AndAlso Common.Helpers.GeneralHelpers.GreaterThanOrEqual(Of Integer?)(.VersionNo, 4)

                ' HasProformaData is only read here, never assigned, and it is compared against
                ' True through ExactMatch like the other flags.
                Dim _HasProformaData As Boolean = Common.Helpers.GeneralHelpers.ExactMatch(.HasProformaData, True)

                Dim _InclSpouse_IsNo As Boolean = Common.Helpers.GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True)

                Dim _TaxReturnStatusID_IsFinal As Boolean = Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)

                Dim _VersionNoEquals1 As Boolean = Common.Helpers.GeneralHelpers.ExactMatch(.VersionNo, 1)

                ' The State is built from positional arguments, so these seven values must stay in
                ' the order of the State constructor's parameters.
                Return New State(tmp_Add, tmp_Edit, _Form1099YNAnswerID_IsNotNo_VersionGreaterEqualTo4, _HasProformaData, _InclSpouse_IsNo, _TaxReturnStatusID_IsFinal, _VersionNoEquals1)

            End With
        End Function

        ''' <summary>
        ''' Works in three phases: it resets all eight state permissions, applies the rules below,
        ''' then calls ApplyPermissionType. The rules only ever set ReadOnly and never restore
        ''' Allow, so when several conditions are true the control is still just ReadOnly.
        ''' MainCancelButton is not touched here.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    _CurrentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .BankAccountNoTextBox.ControlPermissions.ResetState()
                    .BankNameTextBox.ControlPermissions.ResetState()
                    .Form1099YNAnswerIDComboBox.ControlPermissions.ResetState()
                    .InterestAmtTextBox.ControlPermissions.ResetState()
                    .TaxAmtTextBox.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()

                    ' A final tax return makes every control listed in the reset above ReadOnly,
                    ' including Save and Delete further down.
                    If _CurrentState.TaxReturnStatusID_IsFinal = True Then
                        .BankAccountNoTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.HasProformaData = True Then
                        .BankNameTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.TaxReturnStatusID_IsFinal = True Then
                        .BankNameTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.TaxReturnStatusID_IsFinal = True Then
                        .Form1099YNAnswerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    ' The amount boxes are locked both by the answer/version flag and by a final
                    ' return, so either condition alone makes them read-only.
                    If _CurrentState.Form1099YNAnswerID_IsNotNo_VersionGreaterEqualTo4 = True Then
                        .InterestAmtTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.TaxReturnStatusID_IsFinal = True Then
                        .InterestAmtTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.Form1099YNAnswerID_IsNotNo_VersionGreaterEqualTo4 = True Then
                        .TaxAmtTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.TaxReturnStatusID_IsFinal = True Then
                        .TaxAmtTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    ' TSJTypeIDComboBox has the most locks: edit mode, proforma data,
                    ' InclSpouse_IsNo, a final return or version 1. It is editable only when a new
                    ' record is being added and none of the other four conditions holds.
                    If _CurrentState.Edit = True Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.HasProformaData = True Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.InclSpouse_IsNo = True Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.TaxReturnStatusID_IsFinal = True Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.VersionNoEquals1 = True Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    If _CurrentState.TaxReturnStatusID_IsFinal = True Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                        .MainDeleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.[ReadOnly]
                    End If

                    ' Applied only after every rule has run, so each control gets its final state
                    ' permission once, with Save and Delete applied last.
                    .BankAccountNoTextBox.ControlPermissions.ApplyPermissionType()
                    .BankNameTextBox.ControlPermissions.ApplyPermissionType()
                    .Form1099YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .InterestAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex_sde As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex_sde, ex_sde.Message, ex_sde.ParameterText, ex_sde.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose = True Then Call My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        'END_STATE_CODE
#End Region
#Region "Form Event Code"
        'BEGIN_FORM_EVENT_CODE
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim tmp_AllAreValid As Boolean = True

            With _cfg.Fields

                ' AndAlso means Main_PreSave runs only when Save is allowed, and its False result
                ' stops the save before Main_Save is called.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allow _
                    AndAlso _cfg.DataBinder.Main_PreSave() = True Then

                    Dim tmp_Saved As Boolean = _cfg.DataBinder.Main_Save()
                    If tmp_Saved And tmp_AllAreValid Then

                        If _cfg.IsCloseOnSave = True Then

                            ' With close-on-save, the dialog ends with OK and the record is not
                            ' reloaded here unless IsResetOnSave is also set.
                            _cfg.DialogForm.DialogResult = DialogResult.OK

                        ElseIf _cfg.IsResetOnSave = False Then

                            _cfg.IsInitialised = False
                            ' Copies the current TaxInterestID into SpawnParameters and clears
                            ' IsInitialised before Refresh, so the screen is set up again with
                            ' that ID.
                            _cfg.SpawnParameters.TaxInterestID = .TaxInterestID
                            _cfg.Refresh()

                        End If
                    End If

                    ' Checked separately from the branch above, so with IsResetOnSave True the
                    ' screen is refreshed without passing on TaxInterestID, even after
                    ' close-on-save set DialogResult.
                    If tmp_Saved And tmp_AllAreValid AndAlso _cfg.IsResetOnSave = True Then

                        _cfg.IsInitialised = False
                        _cfg.Refresh()

                    End If
                End If
            End With

        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields


                ' Nothing is deleted unless the user answers Yes. The dialog result is set to OK
                ' only when DataBinder.Delete returns True; otherwise the dialog stays open.
                If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    If _cfg.DataBinder.Delete() = True Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK

                    End If
                End If

            End With
        End Sub
        'END_FORM_EVENT_CODE
#End Region
    End Class

End Namespace
