' Screen logic for the non-US private pension editor. It handles keyboard shortcuts, reacts to
' edits of the notes text box and the yes/no answer combo, and works out which controls are
' enabled. Everything goes through the shared Configuration, which supplies the fields, the data
' binder and the dialog form. Each edit marks the binder dirty and calls
' Main_RefreshControlPermissions to update Save and Cancel. A change of answer also calls
' RefreshState, which builds a State snapshot through GetState and applies the disable rules.
' Every handler sends its exceptions to SetAbortAndClose and reports a critical error from its
' Finally block.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports System.Windows.Forms.Keys
Imports RENNONOR = TELRAREL.Common.Helpers.RENNONOR
Imports CSV = RalnoRo.WinForms.Settings.WFSV
Imports GH = TELRAREL.Common.Helpers.GeneralHelpers
Imports SDT = TELRAREL.Common.DAL.Silos.YNAnswer

Namespace TaxReturn_NonUSPrivatePension.Editor
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Only RefreshState assigns this, so it stays Nothing until the first RefreshState call.
  ''' </summary>
  Private _currentState As State

  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property


  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#Region " Event Handlers "

    ''' <summary>
    ''' On KeyDown
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        Try

            With _cfg

                ' F7 and F8 move focus through SelectNextControl, which only stops on tab stops
                ' and wraps at either end.
                If e.KeyCode = F7 Then ' Select Previous Control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf e.KeyCode = F8 Then ' Select Next Control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf e.KeyCode = F12 Then ' (F12) Save
                    ' F12 only highlights the save button and does not save; Alt+S below is the
                    ' shortcut that actually runs the save.
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf e.Alt And e.KeyCode = S Then ' (Alt + S) Save
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enable Then
                        .Fields.MainSaveButton.Select()
                        ' Sender and event args are passed as Nothing because the click handler
                        ' does not read them, and it checks the permission again itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = F11 Then ' (F11) Cancel
                    _cfg.Fields.MainCancelButton.Highlight()

                ElseIf e.Alt And e.KeyCode = C Then ' (Alt + C) Cancel
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enable Then
                        .Fields.MainCancelButton.Select()
                        ' Alt+C closes the dialog with DialogResult.Cancel and discards any
                        ' unsaved edits.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If

            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message on to the abort;
            ' any other exception passes only the exception.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Finally runs after either catch, so the critical error screen appears whenever the
            ' configuration is flagged to abort.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


''' <summary>
''' NonUSPrivatePensionNotesTextBox_TextChanged
''' </summary>
Public Sub NonUSPrivatePensionNotesTextBox_TextChanged(sender as System.Object, e as System.EventArgs)

  Try


    With _cfg.Fields


      ' Any keystroke marks the binder dirty, which enables Save in
      ' Main_RefreshControlPermissions; RefreshState is not called here because the notes text
      ' does not feed into State.
      _cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.UserInput)

    End With


  Catch ex As ScreenDataException
    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
  Catch ex As Exception
    _cfg.SetAbortAndClose(ex)
  Finally
    If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
  End Try

End Sub

''' <summary>
''' NonUSPrivatePensionYNAnswerIDComboBox_SelectedValueChanged
''' </summary>
Public Sub NonUSPrivatePensionYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
  Try

    With _cfg.Fields


      ' One of these two checks always holds, so every change of answer empties the notes box.
      If Not .NonUSPrivatePensionYNAnswerIDComboBox.SelectedValue.HasValue Then
        .NonUSPrivatePensionNotesTextBox.Value = Nothing

      End If


      If .NonUSPrivatePensionYNAnswerIDComboBox.SelectedValue.HasValue Then
        .NonUSPrivatePensionNotesTextBox.Value = Nothing

      End If


      _cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.UserInput)
      ' RefreshState runs after the answer changes because the answer sets
      ' NonUSPrivatePensionYNAnswerID_IsNotYes, which decides whether the notes box is disabled.
      RefreshState

    End With

  Catch ex As ScreenDataException
    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
  Catch ex As Exception
    _cfg.SetAbortAndClose(ex)
  Finally
    If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
  End Try
End Sub

#End Region

#Region " Main Methods "

#Region " Refresh Control Permissions "

    Private _Main_RefreshControlPermissions_Last_IsDirtyFlag As Boolean
    ''' <summary>
    ''' Save is enabled only while the binder is dirty and is otherwise disabled and hidden. While
    ''' dirty, Cancel gets the caption "&amp;Cancel", which also gives it the Alt+C mnemonic. Cancel
    ''' itself is always enabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            ' Change Detection
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isNoChanges As Boolean = True
            If isDirty <> _Main_RefreshControlPermissions_Last_IsDirtyFlag Then _Main_RefreshControlPermissions_Last_IsDirtyFlag = isDirty

            ' Toggle Save button based on IsDirty flag
            If isDirty AndAlso isNoChanges Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enable
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.DisableAndHide
            End If

            ' Toggle Cancel button based on IsDirty flag
            If isDirty Then
                .MainCancelButton.Caption = "&Cancel"
            Else
                .MainCancelButton.ResetCaption()
            End If


            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enable


        End With

    End Sub

#End Region

#Region " Refresh State "

  ''' <summary>
  ''' Builds a State snapshot from the current field values. Add and Edit depend on whether
  ''' TaxReturnID has a value.
  ''' </summary>
  Protected Function GetState() As State

    With _cfg.Fields

      Dim IsNotValidNationality as Boolean = GH.ExactMatch(.IsNotValidNationality, True)
      ' True when no answer is selected or when the selected row's ISYES column is not True.
      ' OrElse ensures SelectedDataRow is read only when there is a selection.
      Dim NonUSPrivatePensionYNAnswerID_IsNotYes as Boolean = Not .NonUSPrivatePensionYNAnswerIDComboBox.SelectedValue.HasValue _
        OrElse Not (GH.ExactMatch(.NonUSPrivatePensionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(SDT.Fields.ISYES), True))
      Dim TaxReturnStatusID_IsFinal as Boolean = GH.ExactMatch(.TaxReturnStatusID_IsFinal, True)
      Dim VersionNo_GreaterThan1 as Boolean = GH.GreaterThan(.VersionNo, 1)

      Return New State(Add:=Not .TaxReturnID.HasValue,
        Edit:=.TaxReturnID.HasValue,
        IsNotValidNationality:=IsNotValidNationality,
        NonUSPrivatePensionYNAnswerID_IsNotYes:=NonUSPrivatePensionYNAnswerID_IsNotYes,
        TaxReturnStatusID_IsFinal:=TaxReturnStatusID_IsFinal,
        VersionNo_GreaterThan1:=VersionNo_GreaterThan1)
    End With


  End Function

''' <summary>
''' RefreshState
''' </summary>
Public Sub RefreshState()
  Try


    With _cfg.Fields

      ' State is recomputed first so that the rules below see the current field values.
      _currentState = GetState()

      ' Reset Permissions
      .MainSaveButton.ControlPermissions.ResetState()
      .NonUSPrivatePensionNotesTextBox.ControlPermissions.ResetState()
      .NonUSPrivatePensionYNAnswerIDComboBox.ControlPermissions.ResetState()

      ' TextBox Control Permissions
      If _currentState.IsNotValidNationality Then .NonUSPrivatePensionNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow
      ' Example: answering No disables only the notes box, because the combo and Save do not test
      ' this flag.
      If _currentState.NonUSPrivatePensionYNAnswerID_IsNotYes Then .NonUSPrivatePensionNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow
      If _currentState.TaxReturnStatusID_IsFinal Then .NonUSPrivatePensionNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow
      If _currentState.VersionNo_GreaterThan1 Then .NonUSPrivatePensionNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow

      ' ComboBox Control Permissions
      If _currentState.IsNotValidNationality Then .NonUSPrivatePensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow
      If _currentState.TaxReturnStatusID_IsFinal Then .NonUSPrivatePensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow
      If _currentState.VersionNo_GreaterThan1 Then .NonUSPrivatePensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow

      ' SaveButton Control Permissions
      If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow
      If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow
      If _currentState.VersionNo_GreaterThan1 Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DisableAndShow

      ' Apply Permissions
      .NonUSPrivatePensionNotesTextBox.ControlPermissions.ApplyPermissionType()
      .NonUSPrivatePensionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()

      .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With

  Catch ex As ScreenDataException
    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
  Catch ex As Exception
    _cfg.SetAbortAndClose(ex)
  Finally
    If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
  End Try


End Sub

#End Region

#Region " Save, Complete and Cancel Buttons "

    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

        ' isExit is fixed True, so the post-save branches depend only on isComplete and the two
        ' post-save flags.
        Dim isExit As Boolean = True

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enable Then ' Determine if button has enabled permission
                ' If Main_PreSave returns False, nothing is saved and the dialog stays as it is.
                If _cfg.DataBinder.Main_PreSave() Then

                    ' Note: The Save and Complete button functionality were intentionally separated into two distinct methods in the Data Binder.
                    '       So if adjustments are warranted post generation, the code can be moved with ease.

                    'Save
                    Dim isComplete As Boolean = _cfg.DataBinder.Main_Save()

                    ' What to do post save
                    If isComplete And isExit Then
                        ' By default (IsCloseOnSave True) the dialog closes with OK. Otherwise,
                        ' unless reset-on-save is set, IsInitialised is cleared and TaxReturnID is
                        ' copied into the spawn parameters. Clearing IsInitialised makes
                        ' Configuration.Refresh rebind the controls.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    ' What to do post Complete
                    If isComplete And isExit AndAlso _cfg.IsResetOnSave Then
                        ' Reset-on-save refreshes without copying TaxReturnID, so the spawn
                        ' parameters keep the ID they already had.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Sets DialogResult.Cancel before closing the dialog; there is no dirty check, so unsaved
    ''' edits are dropped without a prompt.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            ' Note: Cancel button is always enabled and no permissions check is required.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

#End Region

#End Region

End Class
End Namespace
