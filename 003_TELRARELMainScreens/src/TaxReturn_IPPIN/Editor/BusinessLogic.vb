' Runs the IPPIN editor screen: it reacts to keys and field changes, recalculates which controls
' may be used, and handles save and cancel. Every method works on the single Configuration given
' to the constructor, which supplies the controls, the data binder and the dialog. A field change
' marks the data binder dirty and calls Main_RefreshControlPermissions to set the modal
' permissions of Save and Cancel. Answer combo changes also call RefreshState, which takes a State
' snapshot through GetState and then sets and applies state permissions on five controls. Most
' handlers send failures to SetAbortAndClose and then check the abort flag in Finally.
Option Compare Binary
Option Explicit On
Option Infer Off

Imports RalnoRo
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports System.Windows.Forms
Imports TELRAREL.Common.Structures

Namespace TaxReturn_IPPIN.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared by every method; all screen fields, the DataBinder, the dialog form and the abort
        ''' handling are reached only through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Written only by RefreshState, so it holds the snapshot from the most recent call and can
        ''' lag behind the fields until RefreshState runs again.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration; CurrentState does not reflect the screen until
        ''' RefreshState has been called.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Only the first matching branch runs. Alt+S and Alt+C fire their click handlers only when
        ''' the button's current permission is Granted, so a shortcut cannot act through a denied or
        ''' disabled button.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = Windows.Forms.Keys.F7 Then
                        'F7 = Previous Control
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)


                    ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
                        'F8 = Next Control
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
                        'F12 = Highlight Save Button
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf (e.Alt And (e.KeyCode = Windows.Forms.Keys.S)) Then
                        'Alt S = Save
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Granted) Then
                            ' Moving focus to the button first takes it off the field being edited
                            ' before the save runs.
                            .Fields.MainSaveButton.Select()
                            ' Sender and event args are passed as Nothing; MainSaveButton_Click
                            ' does not read either and checks the Granted permission again itself.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                        'F11 = Highlight Cancel Button
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'Alt + C = Cancel
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Granted) Then
                            .Fields.MainCancelButton.Select()
                            ' CancelButton_Click closes the dialog straight away, even when the
                            ' data binder is dirty.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With

            Catch sdx As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on, while any
                ' other exception is passed on alone.
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' This check reads the flag on the shared configuration, so it responds to an
                ' abort set by either catch block above.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Typing only updates the Save and Cancel permissions; RefreshState is not called, so
        ''' state permissions never change from text edits.
        ''' </summary>
        Public Sub IPPINTextBox_TextChanged(sender As Object, e As EventArgs)
            With _cfg
                Try
                    With _cfg.Fields

                        ' The dirty flag is set on every change without comparing against loaded
                        ' values, so typing text and then deleting it still leaves Save granted.
                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Normal)

                    End With

                Catch sdx As ScreenDataException
                    .SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)

                Catch ex As Exception
                    .SetAbortAndClose(ex)

                Finally
                    If .IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Changing the taxpayer's IPPIN answer recalculates which IPPIN controls are usable.
        ''' </summary>
        Public Sub IPPINYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            With _cfg
                Try
                    With _cfg.Fields

                        ' Between this check and the next one, the IPPIN text is cleared whether
                        ' or not an answer is now selected, so any change of answer empties it.
                        If Not .IPPINYNAnswerIDComboBox.SelectedValue.HasValue Then
                            .IPPINTextBox.Value = Nothing
                        End If
                        If .IPPINYNAnswerIDComboBox.SelectedValue.HasValue Then
                            .IPPINTextBox.Value = Nothing
                        End If

                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Normal)

                        ' Runs after the modal refresh; it reads the newly selected row's ISYES
                        ' value to decide whether the IPPIN text box is denied.
                        RefreshState()

                    End With

                Catch sdx As ScreenDataException
                    .SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)

                Catch ex As Exception
                    .SetAbortAndClose(ex)

                Finally
                    If .IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

        Public Sub SpouseIPPINTextBox_TextChanged(sender As Object, e As EventArgs)
            With _cfg
                Try
                    With _cfg.Fields

                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Normal)

                    End With

                Catch sdx As ScreenDataException
                    .SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)

                Catch ex As Exception
                    .SetAbortAndClose(ex)

                Finally
                    If .IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Does the same for the spouse: any answer change clears the spouse IPPIN, marks the
        ''' screen dirty and recalculates permissions.
        ''' </summary>
        Public Sub SpouseIPPINYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            With _cfg
                Try
                    With _cfg.Fields

                        If Not .SpouseIPPINYNAnswerIDComboBox.SelectedValue.HasValue Then
                            .SpouseIPPINTextBox.Value = Nothing
                        End If
                        If .SpouseIPPINYNAnswerIDComboBox.SelectedValue.HasValue Then
                            .SpouseIPPINTextBox.Value = Nothing
                        End If

                        _cfg.DataBinder.IsDirty = True
                        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Normal)

                        RefreshState()

                    End With

                Catch sdx As ScreenDataException
                    .SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)

                Catch ex As Exception
                    .SetAbortAndClose(ex)

                Finally
                    If .IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Holds the dirty flag seen on the last Main_RefreshControlPermissions call.
        ''' </summary>
        Private _isDirty As Boolean

        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True 'If there are extra validations they should be added in the field below, for example: E.OtherAddressField.Value IsNot Nothing

                If isDirty <> _isDirty Then
                    _isDirty = isDirty
                End If

                ' Because isValid is always True here, Save is granted exactly when the binder is
                ' dirty. For example, a freshly loaded screen gives Disabled, and one edit gives
                ' Granted.
                If isDirty AndAlso isValid <> False Then
                    _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Granted
                Else
                    _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' The Cancel button is always granted in this layer. Only its caption changes: the
                ' default caption when the screen is clean, or "&Cancel" once it is dirty, where
                ' the ampersand marks C as the mnemonic.
                If Not (isDirty) Then
                    _cfg.Fields.MainCancelButton.ResetCaption()
                Else
                    _cfg.Fields.MainCancelButton.Caption = "&Cancel"
                End If
                _cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Granted

            End With
        End Sub

        ''' <summary>
        ''' The seven booleans are positional, so their order must match the State constructor. Each
        ''' IsNotYes value is True unless an answer is selected and its row's ISYES is True. For
        ''' example, no selection gives True, a row with ISYES False gives True, and a Yes row gives
        ''' False. AndAlso keeps SelectedDataRow from being read when nothing is selected.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                    Not (.TaxReturnID.HasValue),
                    .TaxReturnID.HasValue,
                    GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True),
                    Not (.IPPINYNAnswerIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(.IPPINYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
                    GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                    Not (.SpouseIPPINYNAnswerIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(.SpouseIPPINYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
                    GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' Applies the rules in the following order: reset, deny, apply. Each rule is a separate If
        ''' that only sets Denied, so any one condition is enough. For example, with the answer Yes,
        ''' a valid nationality and a non-final return, the IPPIN text box keeps its reset
        ''' permission; switching the answer to No denies it.
        ''' </summary>
        Public Sub RefreshState()
            Try

                With _cfg.Fields

                    ' Taking the snapshot once means every rule below reads the same values, and
                    ' CurrentState matches what was applied.
                    _currentState = GetState()

                    ' The reset comes before the rules, which never grant. It allows a control
                    ' denied by an earlier state to become usable again.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .IPPINTextBox.ControlPermissions.ResetState()
                    .IPPINYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .SpouseIPPINTextBox.ControlPermissions.ResetState()
                    .SpouseIPPINYNAnswerIDComboBox.ControlPermissions.ResetState()

                    If _currentState.IPPINYNAnswerID_IsNotYes Then
                        .IPPINTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.IsNotValidNationality Then
                        .IPPINTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .IPPINTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If


                    If _currentState.IsNotValidNationality Then
                        .IPPINYNAnswerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .IPPINYNAnswerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If


                    ' Both spouse controls are denied when no spouse is included. The spouse text
                    ' box is also denied unless the spouse answer is Yes.
                    If _currentState.InclSpouse_IsNo Then
                        .SpouseIPPINTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.IsNotValidNationality Then
                        .SpouseIPPINTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.SpouseIPPINYNAnswerID_IsNotYes Then
                        .SpouseIPPINTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .SpouseIPPINTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If


                    If _currentState.InclSpouse_IsNo Then
                        .SpouseIPPINYNAnswerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.IsNotValidNationality Then
                        .SpouseIPPINYNAnswerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .SpouseIPPINYNAnswerIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If


                    ' A final return or an invalid nationality denies Save in the state layer,
                    ' whatever its modal permission from the dirty flag.
                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    End If

                    ' Permissions are applied only after all rules are set, so each control
                    ' changes once per refresh.
                    .IPPINTextBox.ControlPermissions.ApplyPermissionType()
                    .IPPINYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .SpouseIPPINTextBox.ControlPermissions.ApplyPermissionType()
                    .SpouseIPPINYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' AndAlso means Main_PreSave runs only when Save is granted, and Main_Save runs only when
        ''' PreSave returns True. If Main_Save returns False, nothing further happens and the screen
        ''' stays as it was.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim isValid As Boolean = True

            With _cfg.Fields
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Granted) AndAlso (_cfg.DataBinder.Main_PreSave) Then
                    Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()
                    If isSaved And isValid Then
                        ' There are three outcomes after a successful save. With close on save,
                        ' the dialog result becomes OK. Without close or reset, the screen
                        ' reinitialises on the saved TaxReturnID. With reset on save, it
                        ' reinitialises from its existing spawn parameters.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not (_cfg.IsResetOnSave) Then
                                _cfg.IsInitialised = False
                                ' Copying the field's TaxReturnID into the spawn parameters makes
                                ' the refresh load the return just saved, not the one the screen
                                ' was opened with.
                                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                    ' This block is separate from the one above, so when both IsCloseOnSave and
                    ' IsResetOnSave are set, the dialog result is set to OK and the screen also
                    ' refreshes.
                    If isSaved And isValid Then
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' Unlike the other handlers, there is no dirty check, confirmation or exception handling;
        ''' the dialog result is set to Cancel before Close is called.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class

End Namespace
