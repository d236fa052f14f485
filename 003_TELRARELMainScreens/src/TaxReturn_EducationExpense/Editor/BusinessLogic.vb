' Runs the behaviour of the education-expense editor dialog: keyboard shortcuts, the yes/no combo
' box change, Save and Cancel availability, and the save and cancel actions. Configuration
' supplies the shared fields, data binder and dialog form, and Controller attaches the click and
' value-change handlers here. A combo change marks the binder dirty, and
' Main_RefreshControlPermissions turns that flag into the modal rules (Save allowed or hidden,
' Cancel caption). RefreshState then adds read-only state rules from a State snapshot and applies
' them. Handlers that catch exceptions pass them to SetAbortAndClose and, once the abort flag is
' set, to the screen's critical-error path.
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxReturn_EducationExpense.Editor

Namespace TaxReturn_EducationExpense.Editor

  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot replaced on every RefreshState call; it holds the structure's default (all flags
    ''' False) until the first call.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backward and forward, and F12 and F11 only highlight Save and Cancel.
    ''' Alt+S and Alt+C select the button and run its handler, but only when its current permission
    ''' is Allow; the handlers receive Nothing for sender and args.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ScreenDataEx As ScreenDataException
        _cfg.SetAbortAndClose(ScreenDataEx, ScreenDataEx.Message, ScreenDataEx.ParameterText, ScreenDataEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Finally runs after success as well, so the critical-error path is taken whenever the
        ' abort flag is set, whether this call or an earlier one set it.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    Public Sub EducationExpenseYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try
        Dim fields = _cfg.Fields

        ' Any selection change that raises this event marks the form dirty, and the permission
        ' refresh below then allows Save.
        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.userEvent)
      Catch ScreenDataEx As ScreenDataException
        _cfg.SetAbortAndClose(ScreenDataEx, ScreenDataEx.Message, ScreenDataEx.ParameterText, ScreenDataEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Sets only the modal layer of permissions, from the binder's dirty flag: dirty makes Save
    ''' Allow, clean makes it Hide, and Cancel is Allow either way. For example, a clean form shows
    ''' Cancel with its default caption and no Save, while a dirty one shows Save and "&amp;Cancel"
    ''' with C as its access key.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      Dim fields = _cfg.Fields

      Static s_lastIsDirty As Boolean
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim hasControlsInValidate As Boolean = True

      If s_lastIsDirty <> isDirty Then
        s_lastIsDirty = isDirty
      End If

      If isDirty AndAlso hasControlsInValidate Then
        fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
      Else 'any(yes, read only, none) means not allow edit & save.
        fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
      End If

      If isDirty = False Then
        fields.MainCancelButton.ResetCaption()
      Else
        fields.MainCancelButton.Caption = "&Cancel"
      End If

      fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
    End Sub


    ''' <summary>
    ''' Add is True exactly when TaxReturnID has no value and Edit exactly when it has one, so one
    ''' of the two is always True; the other two flags come from ExactMatch against True.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Add:=Not .TaxReturnID.HasValue, Edit:=.TaxReturnID.HasValue,
                         IsNotValidNationality:=GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                         TaxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
      End With
    End Function

    ''' <summary>
    ''' Rebuilds the snapshot, then for the combo box and Save, clears old state rules, sets
    ''' ReadOnly if either flag holds, and applies the result on top of the modal rules.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()

          ' Control Security
          'Style : Controls are reset in their state in the order of defining Base rules(Modal), then State rules
          .MainSaveButton.ControlPermissions.ResetState()
          ' Resetting first keeps a ReadOnly from an earlier call from lingering after both flags
          ' have cleared.
          .EducationExpenseYNAnswerIDComboBox.ControlPermissions.ResetState()
          ' Both conditions set the same value, so their order does not matter and either one
          ' alone locks the control.
          If _currentState.IsNotValidNationality Then .EducationExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal Then .EducationExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

          ' Apply
          .EducationExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          ' Apply runs last so the control shows the combined modal and state permission.
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ScreenDataEx As ScreenDataException
        _cfg.SetAbortAndClose(ScreenDataEx, ScreenDataEx.Message, ScreenDataEx.ParameterText, ScreenDataEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless Save is currently Allow and Main_PreSave returns True. After a
    ''' successful Main_Save with the defaults (close on save True, reset on save False), the dialog
    ''' result becomes OK. With close on save off and reset off, the screen reinitialises on the
    ''' saved TaxReturnID.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim IsGridValid As Boolean = True
      With _cfg.Fields
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
          If _cfg.DataBinder.Main_PreSave() Then


            Dim isSaved = _cfg.DataBinder.Main_Save()


            If isSaved And IsGridValid Then
              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
              Else
                If Not _cfg.IsResetOnSave Then
                  _cfg.IsInitialised = False
                  ' Passing the saved ID into the spawn parameters makes the reloaded screen
                  ' target that return, so GetState then reports Edit.
                  _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                  _cfg.Refresh()
                End If
              End If
            End If

            ' Runs independently of the branch above, so with both IsCloseOnSave and IsResetOnSave
            ' True the dialog result is set and the screen is still reinitialised.
            If isSaved And IsGridValid AndAlso _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If


          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Sets Cancel as the dialog result and closes, whatever the dirty state; the permission check
    ''' lives only in KeyDown.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End Sub

  End Class
End Namespace
