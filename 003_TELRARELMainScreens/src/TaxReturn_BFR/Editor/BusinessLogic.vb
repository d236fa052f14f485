' Runs the behaviour of a small edit dialog with two answer combo boxes. It turns function keys
' and Alt shortcuts into focus moves, button highlights, saves and cancels, and marks the data
' dirty when either combo box changes. Permissions are set in two layers.
' Main_RefreshControlPermissions sets the modal layer from the data binder's dirty flag.
' RefreshState takes a State snapshot of field values, sets the state layer and then applies
' permissions. Every handler sends exceptions to the configuration's abort flag, and its Finally
' block reports a critical error whenever that flag is set.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Windows.Forms

Namespace TaxReturn_BFR.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared hub for fields, data binder, dialog form, flags and abort state; every member
        ''' reaches the screen through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the snapshot from the last RefreshState call and is Nothing before that.
        ''' RefreshState writes the compiler-generated backing field _currentState, because the
        ''' property itself is read-only.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
        Dim _isDirty As Boolean                ' This is just set to hold the current value of _Cfg.DataBinder.IsDirty

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' F7 moves focus backward and F8 forward. F12 and F11 only highlight the save and cancel
        ''' buttons, while Alt+S and Alt+C carry out the action. The branches are tested in order,
        ''' so a key press acts on at most one of them.
        ''' </summary>
        Public Overloads Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        .SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        .SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Alt+S saves only while the save button's current permission is Enabled,
                        ' so the shortcut does nothing when the button is disabled or read-only.
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.MainSaveButton.Select()
                            ' Passing Nothing for sender and e works because MainSaveButton_Click
                            ' reads neither argument.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Cancel has the same gate as save. CancelButton_Click then sets
                        ' DialogResult.Cancel and closes the form.
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException brings its own message, parameter text and user message,
                ' which are passed on. Other exceptions pass only the exception itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                      ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing,
                                      Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\BusinessLogic.vb", "KeyDown")
            Finally
                ' The Finally block checks the shared flag rather than a local exception, so the
                ' critical-error report follows any abort that is set when the handler ends.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Any change of selection marks the binder dirty. Recomputing the modal permissions then
        ''' enables save and relabels cancel.
        ''' </summary>
        Public Sub BFRYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                      ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\BusinessLogic.vb", "BFRYNAnswerIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing,
                                      Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\BusinessLogic.vb", "BFRYNAnswerIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same as the main combo box handler: the change marks the data dirty and refreshes the
        ''' modal permissions.
        ''' </summary>
        Public Sub SpouseBFRYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                      ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\BusinessLogic.vb", "SpouseBFRYNAnswerIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing,
                                      Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\BusinessLogic.vb", "SpouseBFRYNAnswerIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Sets only the modal layer. Dirty data enables save, clean data disables it, and cancel
        ''' stays enabled either way. The interaction type and gridName are accepted but not read
        ''' here. Example: after a combo box change IsDirty is True, so save becomes Enabled and
        ''' cancel reads "&amp;Cancel". After a refresh of unchanged data, save is Disabled and the
        ''' caption is reset.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType,
                                                              Optional gridName As String = Nothing)

            With _cfg.Fields

                ' Set the IsDirty flag which stays between Calls so I can force the buttons to run on Dirty state only 
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isAlwaysDirty As Boolean = True
                If Not isDirty = _isDirty Then
                    _isDirty = isDirty
                End If

                ' Check if Dirty on UserEvents,  but don't check if Button is being disabled due to Not Dirty
                If isDirty AndAlso isAlwaysDirty <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If Not isDirty Then
                    ' The "&Cancel" caption makes C the button's mnemonic, which matches the Alt+C
                    ' shortcut handled in KeyDown.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            End With
        End Sub
        ''' <summary>
        ''' Builds a State from the current fields. The first two arguments are opposites: one is
        ''' the lack of a TaxReturnID, the other its presence. The two FEIE fields are matched
        ''' against False rather than True. Arguments are positional, so their order has to match
        ''' the State constructor.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .TaxReturnID.HasValue,
                                 .TaxReturnID.HasValue,
                                 ExactMatch(.HasProformaData, True),
                                 ExactMatch(.InclSpouse_IsNo, True),
                                 ExactMatch(.IsNotValidNationality, True),
                                 ExactMatch(.FEIE_IsYes, False),
                                 ExactMatch(.SpouseFEIE_IsYes, False),
                                 ExactMatch(.TaxReturnStatusID_IsFinal, True),
                                 ExactMatch(.VersionNo, 1))
            End With
        End Function
        ''' <summary>
        ''' Recomputes the state layer for the two combo boxes and the save button. All three are
        ''' reset, then each is set to ReadOnly if any of its conditions holds. Since no branch sets
        ''' anything other than ReadOnly, the conditions act as an OR. Example: a final-status
        ''' return makes all three controls read-only, whatever its other values.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Resetting first means each call starts from the reset state, rather than
                    ' building on the ReadOnly settings left by the previous snapshot.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .BFRYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .SpouseBFRYNAnswerIDComboBox.ControlPermissions.ResetState()

                    ' The main combo box becomes read-only for proforma data, invalid nationality,
                    ' NotFEIE_IsYes or final status.
                    If _currentState.HasProformaData Then
                        .BFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsNotValidNationality Then
                        .BFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.NotFEIE_IsYes Then
                        .BFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .BFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If


                    ' The spouse combo box checks the same kinds of condition plus two of its own:
                    ' InclSpouse_IsNo and VersionNoEquals1.
                    If _currentState.HasProformaData Then
                        .SpouseBFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.InclSpouse_IsNo Then
                        .SpouseBFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsNotValidNationality Then
                        .SpouseBFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.NotSpouseFEIE_IsYes Then
                        .SpouseBFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .SpouseBFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.VersionNoEquals1 Then
                        .SpouseBFRYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' Save becomes read-only only for invalid nationality or final status;
                    ' proforma data or FEIE answers alone do not block it.
                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    ' Permissions are applied once, after every state type is set. The labels are
                    ' not reapplied here, unlike in ApplyInitialPermissions.
                    .BFRYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .SpouseBFRYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                      ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing,
                                      Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' A save needs three things: the button must be Enabled, Main_PreSave must return True and
        ''' Main_Save must succeed. With both flags at their defaults (close True, reset False), the
        ''' dialog ends with OK. With close False and reset False, the TaxReturnID is copied into
        ''' the spawn parameters so the refresh reloads the saved record. With close False and reset
        ''' True, the screen refreshes without copying the ID. performClick is always True.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim performClick As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If _cfg.DataBinder.Main_PreSave() Then
                        Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()
                        If isSaved And performClick Then
                            If _cfg.IsCloseOnSave Then
                                ' Setting DialogResult on a form shown as a modal dialog ends that
                                ' dialog with the given result.
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    ' Clearing IsInitialised makes Configuration.Refresh call
                                    ' RefreshControls, so the controls reload from the data
                                    ' instead of keeping the old values.
                                    _cfg.IsInitialised = False
                                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If
                        ' This check is separate from the close branch. With both IsCloseOnSave
                        ' and IsResetOnSave set, the result is OK and the screen is also
                        ' reinitialised and refreshed.
                        If isSaved And performClick AndAlso _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' No dirty check or prompt is made; the dialog closes with Cancel whatever state the data
        ''' is in.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class

End Namespace
