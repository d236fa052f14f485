' Drives the behaviour of the HSA distribution editor: it reacts to keys and control changes,
' decides which controls may be used, and saves or cancels. Control events mark the binder dirty
' and call Main_RefreshControlPermissions, which enables Save and recaptions Cancel from that
' dirty flag. RefreshState then takes a State snapshot from the fields and disables controls for a
' non-Yes answer, an invalid nationality or a final return. Configuration.Refresh also runs both
' on each refresh. Handlers report failures through SetAbortAndClose on the shared Configuration
' and show a critical error when that flags the screen for closing.
Imports System.Data.Common
Imports System.Runtime.CompilerServices
Imports TELRAREL.BusinessTier.Screens.Gen
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.BusinessTier.Documents
Imports RalnoRo.BusinessTier.Silos.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base.Enums

Namespace TaxReturn_HSADistribution.Editor
Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Snapshot built by the most recent RefreshState; until RefreshState first runs it holds the
  ''' structure's default, with every flag False.
  ''' </summary>
  Private _currentState As State

  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  Sub New(config As Configuration)
    _cfg = config
  End Sub

#Region " Initialisation "


#End Region

#Region " Main Form Events "

  ''' <summary>
  ''' Occurs when a key is pressed while the control has focus.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    ' F7 and F8 move focus backward and forward through tab stops. F12 and F11 only highlight Save
    ' and Cancel, while Alt+S and Alt+C actually run them, and only when that button's current
    ' permission is Editable. In VB the = comparison binds tighter than And, so Alt must be held
    ' together with S or C.
    Try

      With _cfg
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()

        ElseIf e.Alt And e.KeyCode = Keys.S Then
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

    Catch sdx As ScreenDataException
      ' A ScreenDataException carries its own parameter text and user message, so they are passed
      ' on in full; any other exception is recorded as it is. The same pattern is repeated in the
      ' other handlers.
      _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Finally runs whether or not an exception was caught here, so an abort flag that is already
      ' set is reported as well.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub


#End Region

#Region " Controls "


  Public Sub HSADistributionExpenseAmtTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' Any edit of the amount marks the screen dirty, which makes Save editable and changes
        ' Cancel's caption. RefreshState is not needed here because GetState does not read the
        ' amount.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Editing)
      End With
    Catch sdx As ScreenDataException
      _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub HSADistributionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If Not .HSADistributionYNAnswerIDComboBox.SelectedValue.HasValue Then
          .HSADistributionExpenseAmtTextBox.Value = Nothing
        End If
        If .HSADistributionYNAnswerIDComboBox.SelectedValue.HasValue Then
          .HSADistributionExpenseAmtTextBox.Value = Nothing
        End If
        ' Order matters: the dirty flag is set before the permission refresh reads it, and
        ' RefreshState runs last so the new answer applies at once. For example, a row whose ISYES
        ' is False makes HSADistributionYNAnswer_IsNotYes True, which disables the amount box.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Editing)
        RefreshState()
      End With
    Catch sdx As ScreenDataException
      _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region " Permissions "

  ''' <summary>
  ''' Main Permissions for changes in Criteria / Selection Controls
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
    ' Example: after an edit IsDirty is True, so Save gets Editable modal permission and Cancel
    ' reads "&Cancel". On a screen that has no changes, Save is AccessDenied and Cancel gets its
    ' default caption back.
    With _cfg.Fields
      Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
      'Wrapper to put in front of ApplyControlPermissions as palceholder if the interactions change
      Dim IsSaveButtonEnabled As Boolean = True
      Static pIsDirty As Boolean

      If IsDirty <> pIsDirty Then pIsDirty = IsDirty
      If IsDirty AndAlso IsSaveButtonEnabled <> False Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
      End If

      'Dependency on Save Button not being Greyed Out
      If Not IsDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      ' Cancel is made editable whether or not the screen is dirty, so the dialog can always be
      ' dismissed.
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
    End With
  End Sub


#End Region

#Region " States "

  ''' <summary>
  ''' Sets up a new State object representing the current state of the form
  ''' </summary>
  Protected Function GetState() As State
    ' A missing TaxReturnID gives Add and a present one gives Edit. The answer counts as not Yes
    ' when nothing is selected or when the selected row's ISYES field does not match True. OrElse
    ' stops before SelectedDataRow is read when there is no selection.
    With _cfg.Fields
      GetState = New State(
        Add:=Not .TaxReturnID.HasValue,
        Edit:=.TaxReturnID.HasValue,
        HSADistributionYNAnswer_IsNotYes:=(Not .HSADistributionYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.HSADistributionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
        IsNotValidNationality:=GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
        TaxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
      )
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields

        _currentState = GetState()

        ' Each control's state permission is reset before the rules below run. The rules only ever
        ' set Disabled, so a control stays usable unless one of its conditions holds on this pass.
        .MainSaveButton.ControlPermissions.ResetState()

        .HSADistributionExpenseAmtTextBox.ControlPermissions.ResetState()
        .HSADistributionYNAnswerIDComboBox.ControlPermissions.ResetState()

        ' The amount box is disabled when any one of three conditions holds: the answer is not
        ' Yes, the nationality is invalid, or the return is final.
        If _currentState.HSADistributionYNAnswer_IsNotYes Then
          .HSADistributionExpenseAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If
        If _currentState.IsNotValidNationality Then
          .HSADistributionExpenseAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.TaxReturnStatusID_IsFinal Then
          .HSADistributionExpenseAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        ' The answer combo and Save are disabled only for an invalid nationality or a final
        ' return, so the answer can still be changed from No to Yes, which re-enables the amount.
        If _currentState.IsNotValidNationality Then
          .HSADistributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.TaxReturnStatusID_IsFinal Then
          .HSADistributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.IsNotValidNationality Then
          .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If
        If _currentState.TaxReturnStatusID_IsFinal Then
          .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        ' Permissions are applied once per control, after every rule has run.
        .HSADistributionExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
        .HSADistributionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    Catch sdx As ScreenDataException
      _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region " Save Button "

  ''' <summary>
  ''' Occurs when the OK button is clicked.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim bSuccess As Boolean = True

    With _cfg.Fields

      ' Saving goes ahead only when Save is Editable and Main_PreSave returns True. The Alt+S path
      ' calls this method with Nothing for both arguments.
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso _cfg.DataBinder.Main_PreSave Then

        Dim retValue = _cfg.DataBinder.Main_Save()

        If retValue And bSuccess Then

          ' With the defaults from Configuration (IsCloseOnSave True, IsResetOnSave False), a
          ' successful save closes the dialog with OK. With both False, the screen reinitialises
          ' and reloads using the saved TaxReturnID.
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
            _cfg.Refresh()
          End If

        End If

        ' When IsResetOnSave is True, the screen reinitialises and refreshes without passing the
        ' saved ID on. Clearing IsInitialised makes Refresh rebind the controls.
        If retValue And bSuccess AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If
    End With
  End Sub

#End Region

#Region " Cancel Button "


  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' DialogResult is set before Close so the caller sees Cancel. There is no dirty check or
      ' save, so unsaved edits are dropped.
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

#End Region

End Class
End Namespace
