' Reacts to user input on the non-US trust editor dialog and keeps its controls' permissions in
' step with the entered data. The combo box change handlers mark the data binder dirty and then
' call Main_RefreshControlPermissions, which enables Save from the dirty flag; the trust answer
' handler also calls RefreshState, which takes a State snapshot of the fields and makes controls
' read-only from it. The Save and Cancel handlers end the dialog or reload the screen through the
' shared Configuration. Every handler with a Try block records its failure on that configuration
' and reports a critical screen error instead of rethrowing.
Option Explicit On
Option Infer Off

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices
Imports TELRAREL.Common.BusinessRules
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Reporting
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace TaxReturn_NonUSTrust.Editor
    ' **************************************************************************************************** 
    ' *****************************              Business_Logic           **************************** 
    ' **************************************************************************************************** 
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared configuration through which every handler reaches the screen's fields, data
        ''' binder, dialog form and abort-and-close flags; it is set once by the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Snapshot from the last RefreshState call; it is only replaced there, so it can lag
        ''' behind the controls until the next refresh.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ' ****************************************************************************************************
        ' *****************************                KeyDown          **************************** 
        ' **************************************************************************************************** 
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            ' F7 and F8 move focus backward and forward, and F12 and F11 only highlight the Save
            ' and Cancel buttons; Alt+S and Alt+C run the matching click handler, but only while
            ' that button has full access, so a disabled Save cannot be run from the keyboard.
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then ' Alt S 
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                            .Fields.MainSaveButton.Select()
                            ' Sender and event arguments are passed as Nothing; the click handlers
                            ' do not read them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then ' Alt C 
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch dbEx As ScreenDataException
                ' Errors are not rethrown: they are recorded on the configuration, and the Finally
                ' block raises a critical screen error whenever the abort flag is set once the
                ' body has finished.
                _cfg.SetAbortAndClose(dbEx, dbEx.Message, dbEx.ParameterText, dbEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub NonUSTrustQuestionnaireYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                End With
                ' Any change to the questionnaire answer marks the screen dirty, which
                ' Main_RefreshControlPermissions then turns into an enabled Save button and a
                ' Cancel caption.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Change)
            Catch dbEx As ScreenDataException
                _cfg.SetAbortAndClose(dbEx, dbEx.Message, dbEx.ParameterText, dbEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub NonUSTrustYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Taken together, these two checks clear the questionnaire answer on every
                    ' change of the trust answer, whether the new value is null or not, so an
                    ' earlier questionnaire choice does not survive a new trust answer.
                    If .NonUSTrustYNAnswerIDComboBox.SelectedValue Is Nothing Then .NonUSTrustQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                    If .NonUSTrustYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .NonUSTrustQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Change)
                ' RefreshState runs after the clear, so the questionnaire's read-only rule is
                ' judged from the new trust answer.
                RefreshState()
            Catch dbEx As ScreenDataException
                _cfg.SetAbortAndClose(dbEx, dbEx.Message, dbEx.ParameterText, dbEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ' ****************************************************************************************************
        ' *****************************                MainRefreshPermissions      ****************************
        ' **************************************************************************************************** 
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Static lastIsDirty As Boolean
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' isValid stays True in this method, so Save access follows isDirty alone: a dirty
                ' screen gives FullAccess and a clean one gives NoAccess.
                Dim isValid As Boolean = True
                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty
                End If
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If
                ' A clean screen shows the Cancel button's default caption; a dirty one shows
                ' &Cancel, where the & marks C as the mnemonic.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel stays fully accessible in both cases, so the dialog can always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            End With
        End Sub

        Protected Function GetState() As State
            Dim result As State
            With _cfg.Fields
                ' Add and Edit are opposite flags that depend on whether TaxReturnID is present.
                ' NonUSTrustYNAnswerID_IsNotYes is true when nothing is selected or when the
                ' selected row's ISYES field is not exactly True; OrElse keeps SelectedDataRow
                ' from being read when there is no selection.
                result = New State(.TaxReturnID Is Nothing, .TaxReturnID IsNot Nothing, .IsNotValidNationality.ExactMatch(True), .NonUSTrustYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not .NonUSTrustYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES).ExactMatch(True), .TaxReturnStatusID_IsFinal.ExactMatch(True))
            End With
            Return result
        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Order matters: the state is captured first, each permission is reset, the
                    ' Read overrides are layered on top, and they only take effect at the Apply
                    ' calls at the end.
                    _CurrentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .NonUSTrustQuestionnaireYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .NonUSTrustYNAnswerIDComboBox.ControlPermissions.ResetState()
                    ' Example: with the trust answer Yes, a valid nationality and a non-final
                    ' status, all three controls keep their reset state. A No or missing answer
                    ' makes only the questionnaire Read. An invalid nationality or a final status
                    ' makes all three Read. The conditions only ever set Read, so their order does
                    ' not change the outcome.
                    If _CurrentState.IsNotValidNationality Then .NonUSTrustQuestionnaireYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    If _CurrentState.NonUSTrustYNAnswerID_IsNotYes Then .NonUSTrustQuestionnaireYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    If _CurrentState.TaxReturnStatusID_IsFinal Then .NonUSTrustQuestionnaireYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    If _CurrentState.IsNotValidNationality Then .NonUSTrustYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    If _CurrentState.TaxReturnStatusID_IsFinal Then .NonUSTrustYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    If _CurrentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    If _CurrentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    .NonUSTrustQuestionnaireYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .NonUSTrustYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch dbEx As ScreenDataException
                _cfg.SetAbortAndClose(dbEx, dbEx.Message, dbEx.ParameterText, dbEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            ' isValid is not changed below, so whether a save goes ahead depends only on
            ' permission, Main_PreSave and Main_Save.
            Dim isValid As Boolean = True

            With _cfg.Fields
                ' AndAlso keeps Main_PreSave from running when Save lacks full access.
                If ((.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess) AndAlso _
                    _cfg.DataBinder.Main_PreSave()) Then
                    Dim saved As Boolean = _cfg.DataBinder.Main_Save()

                    If saved And isValid Then
                        ' With the defaults set in Configuration's constructor (close on save
                        ' true), a successful save sets DialogResult to OK, which closes a form
                        ' shown modally.
                        If _cfg.IsCloseOnSave Then
                            CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            ' When the dialog neither closes nor resets, it reloads for the saved
                            ' return: clearing IsInitialised makes Refresh reread the controls,
                            ' and the field's TaxReturnID is copied into SpawnParameters first.
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If

                    ' Reset on save reloads the screen without copying TaxReturnID into
                    ' SpawnParameters; this check is separate from the one above, so it also runs
                    ' after the close branch when both flags are set.
                    If saved And isValid AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' DialogResult is set before Close, so the caller sees Cancel as the result.
                CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
                CType(_cfg.DialogForm, Form).Close()
            End With
        End Sub
    End Class
End Namespace
