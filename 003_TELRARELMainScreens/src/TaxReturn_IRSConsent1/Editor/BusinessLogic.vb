' Drives the IRS consent editor: it maps shortcut keys to navigation, save and cancel, marks the
' data dirty on each edit, and derives Save and Cancel state from that dirty flag. It also builds
' a State from the loaded fields to make the inputs read-only. Everything runs through the shared
' Configuration, which exposes Fields, DataBinder and DialogForm. Configuration.Refresh calls
' Main_RefreshControlPermissions and then RefreshState, so state-based read-only rules are applied
' after the dirty-based button rules. Failures go to SetAbortAndClose, and a critical error is
' shown once the abort flag is set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_IRSConsent1.Editor

    Public Class BusinessLogic

#Region " Properties "

        ''' <summary>
        ''' Owned by the caller and shared with the other editor classes, so any change made here to
        ''' fields or the binder is seen by them too.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stays Nothing until RefreshState first runs, so CurrentState must not be read before a
        ''' refresh.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Keydown "

        ''' <summary>
        ''' Select Case True takes the first case whose test is True, so each key press triggers at
        ''' most one action.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    Select Case True
                        ' F7 moves back and F8 moves forward through tab stops, using
                        ' Screen.SelectNextControl with wrap, so moving past the last control
                        ' returns to the first.
                        Case e.KeyCode = Keys.F7
                            'Public Shortcut, Don't Remove!
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Case e.KeyCode = Keys.F8
                            'Public Shortcut, Don't Remove!
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Case e.KeyCode = Keys.F12
                            'Public Shortcut, Don't Remove!
                            _cfg.Fields.MainSaveButton.Highlight()
                        ' Comparison binds tighter than And, so this reads as Alt held and the key
                        ' being S; Alt+S when Save is not Enabled does nothing.
                        Case e.Alt And e.KeyCode = Keys.S
                            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                'Public Shortcut, Don't Remove !
                                .Fields.MainSaveButton.Select()
                                ' The click handler ignores sender and e, so Nothing is enough
                                ' here; exceptions from the save path end up in this method's
                                ' Catch blocks.
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        Case e.KeyCode = Keys.F11
                            ' press F11 to jump to Cancel button
                            _cfg.Fields.MainCancelButton.Highlight()
                        Case e.Alt And e.KeyCode = Keys.C
                            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .Fields.MainCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                    End Select
                End With
            Catch sde As Common.Structures.ScreenDataException
                ' A ScreenDataException passes its own message, parameter text and user message;
                ' any other exception passes only itself. In both cases the Finally block reports
                ' the critical error.
                _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " CheckEvents "

        ''' <summary>
        ''' The same body serves the first name, last name and yes/no combo handlers: any edit sets
        ''' IsDirty and recomputes the buttons.
        ''' </summary>
        Public Sub IRSConsent1FirstNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
                End With
            Catch sde As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub IRSConsent1LastNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
                End With
            Catch sde As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub IRSConsent1YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
                End With
            Catch sde As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Save becomes Enabled only while the binder is dirty, because isSaveAllowed is fixed at
        ''' True. Cancel is always Enabled, and only its caption depends on the dirty flag. For
        ''' example, typing a first name gives IsDirty True, so Save becomes Enabled and the caption
        ''' becomes "&amp;Cancel".
        ''' </summary>
        Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim f As Fields = _cfg.Fields
            Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isSaveAllowed As Boolean = True
            Static _IsDirty As Boolean
            If IsDirty <> _IsDirty Then
                _IsDirty = IsDirty
            End If
            ' Set Save Button for IsDirty
            If IsDirty AndAlso isSaveAllowed Then
                ' This sets the modal layer; RefreshState sets the separate state layer on the
                ' same button, so both layers feed the permission in effect.
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
            End If
            ' Set Cancel Button for IsDirty
            If Not IsDirty Then
                ' When the data is clean, the caption goes back to the button's reset value rather
                ' than a fixed string.
                f.MainCancelButton.ResetCaption()
            Else
                f.MainCancelButton.Caption = "&Cancel"
            End If
            f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            f = Nothing
        End Sub

#End Region

#Region " UserStates "

        ''' <summary>
        ''' Builds State from four values in order: no TaxReturnID, a TaxReturnID present, final
        ''' status exactly True, and the result of comparing VersionNo with 3.
        ''' </summary>
        Protected Function GetState() As State
            Dim f As Fields = _cfg.Fields
            Return New State(Not f.TaxReturnID.HasValue,
                             f.TaxReturnID.HasValue,
                             ExactMatch(Of Boolean?)(f.TaxReturnStatusID_IsFinal, True),
                             LessThan(Of Integer?)(f.VersionNo, 3))
        End Function

        ''' <summary>
        ''' Recomputes _currentState and then rebuilds the state-layer permissions of the three
        ''' inputs and Save from it. The date field is not touched here.
        ''' </summary>
        Sub RefreshState()
            Try
                Dim f As Fields = _cfg.Fields
                _currentState = GetState()
                ' Each state permission is reset first, so a read-only flag set by an earlier
                ' state can be dropped when neither condition now holds.
                f.MainSaveButton.ControlPermissions.ResetState()
                f.IRSConsent1FirstNameTextBox.ControlPermissions.ResetState()
                f.IRSConsent1LastNameTextBox.ControlPermissions.ResetState()
                f.IRSConsent1YNAnswerIDComboBox.ControlPermissions.ResetState()

                ' The two conditions act as an OR for each control: either one makes it ReadOnly,
                ' and when both are True the same value is just set twice.
                If _currentState.TaxReturnStatusID_IsFinal Then
                    f.IRSConsent1FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.VersionNo_LessThan3 Then
                    f.IRSConsent1FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    f.IRSConsent1LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.VersionNo_LessThan3 Then
                    f.IRSConsent1LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    f.IRSConsent1YNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.VersionNo_LessThan3 Then
                    f.IRSConsent1YNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.VersionNo_LessThan3 Then
                    f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                ' Apply runs only after every condition has been evaluated, so each control gets
                ' its final combined permission once.
                f.IRSConsent1FirstNameTextBox.ControlPermissions.ApplyPermissionType()
                f.IRSConsent1LastNameTextBox.ControlPermissions.ApplyPermissionType()
                f.IRSConsent1YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                f.MainSaveButton.ControlPermissions.ApplyPermissionType()
                f = Nothing
            Catch sde As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " CheckEvents "

        ''' <summary>
        ''' There is no Try here: exceptions go to the caller, which on the Alt+S path is KeyDown's
        ''' handlers. Main_PreSave must return True before Main_Save runs. IsAllDataSaved is always
        ''' True, so only IsSaved decides the outcome. With the Configuration defaults
        ''' (IsCloseOnSave True, IsResetOnSave False), a successful save sets DialogResult OK.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim IsAllDataSaved As Boolean = True
            With _cfg.Fields
                ' If PermissionType.Enabled then I don't think this test is needed 
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    ' If PreSave True then Save
                    If _cfg.DataBinder.Main_PreSave Then
                        Dim IsSaved As Boolean = _cfg.DataBinder.Main_Save()
                        If IsSaved And IsAllDataSaved Then
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            ElseIf Not _cfg.IsResetOnSave Then
                                ' Clearing IsInitialised makes Configuration.Refresh call
                                ' RefreshControls again instead of keeping the current controls.
                                _cfg.IsInitialised = False 'want this set for next refresh
                                'if copy, paste etc - set spawn params for self refresh 
                                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                _cfg.Refresh() ' self refresh
                            End If
                        End If
                        ' This is separate from the block above: if IsCloseOnSave and
                        ' IsResetOnSave are both True, a save sets DialogResult OK and also
                        ' refreshes, this time without updating the spawn parameters.
                        If IsSaved And IsAllDataSaved AndAlso _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False 'want this set for next refresh
                            _cfg.Refresh() ' self refresh for dims with control breaks otherwise edit on screen management
                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Closes with DialogResult Cancel whatever the dirty flag is; no check or prompt runs here
        ''' before closing.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

#End Region

    End Class

End Namespace
