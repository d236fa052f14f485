' Handles the rental-period editor's behaviour: keyboard shortcuts, date changes, enabling of
' Save, Cancel and Delete, and the save, cancel and delete actions. Every call goes through the
' shared Configuration, which supplies the fields, data binder, dialog form and the save-mode
' flags. A date change marks the binder dirty and reruns Main_RefreshControlPermissions, which
' uses Main_IsValid to decide whether Save is allowed. RefreshState recomputes the add/edit State
' and reapplies the Save and Delete permissions. Handlers that catch errors record them with
' SetAbortAndClose and, whenever the abort flag is set, report a critical screen error in Finally.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports System.Windows.Forms

Namespace TaxCapitalGainPropertyRentalPeriod.Editor
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration that owns the fields, data binder and dialog form that every
  ''' member here works through.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Add/edit state, set by RefreshState; it holds its default value until the first refresh.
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

  ''' <summary>
  ''' Select Case True runs only the first matching case. F7 and F8 move focus backward and forward
  ''' through tab stops with wrapping. F11 and F12 only highlight buttons, while Alt+S and Alt+C
  ''' select the button and invoke its handler, and only when the button's current permission is
  ''' Allow.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        Select Case True
          Case e.KeyCode = Keys.F7

            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          Case e.KeyCode = Keys.F8

            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          Case e.KeyCode = Keys.F12
            _cfg.Fields.MainSaveButton.Highlight()

          Case e.Alt And e.KeyCode = Keys.S

            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.MainSaveButton.Select()
              ' Passing Nothing for sender and args works because the save handler reads neither.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          Case e.KeyCode = Keys.F11
            _cfg.Fields.MainCancelButton.Highlight()

          Case e.Alt And e.KeyCode = Keys.C

            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

        End Select

      End With

    Catch ex As Common.Structures.ScreenDataException
      ' ScreenDataException carries extra parameter and user-facing text, so it is caught before
      ' the general Exception case.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub


  ''' <summary>
  ''' Any change to the end date counts as an edit, so the binder is flagged dirty and Save can
  ''' become available once the form is valid.
  ''' </summary>
  Public Sub EndDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        '//-- set the DataBinder
        _cfg.DataBinder.IsDirty = True

        '//-- refresh the control permissions
        Main_RefreshControlPermissions(UserInteractionType.UserAction)

      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  ''' <summary>
  ''' Same as the end-date handler: flags the binder dirty and re-evaluates the buttons.
  ''' </summary>
  Public Sub StartDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        '//-- set the DataBinder
        _cfg.DataBinder.IsDirty = True

        '//-- refresh the control permissions
        Main_RefreshControlPermissions(UserInteractionType.UserAction)

      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Mirrors the binder's dirty flag as of the last permission refresh.
  ''' </summary>
  Private _lastValidStateDirty As Boolean
  ''' <summary>
  ''' Save is allowed only when the form is both dirty and valid, so a dirty form with no start date
  ''' gives Deny. Cancel is always allowed, captioned &amp;Cancel (Alt+C mnemonic) when dirty and
  ''' given its default caption otherwise. Delete is allowed only for an existing record, one with a
  ''' rental-period ID.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim isValid As Boolean = True

      If Not Main_IsValid() Then isValid = False

      '//-- this is used to reset hidden dependencies
      If isDirty <> _lastValidStateDirty Then _lastValidStateDirty = isDirty

      If isDirty AndAlso isValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
      End If

      If Not isDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow

      If .TaxCapitalGainPropertyRentalPeriodID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
      End If

    End With
  End Sub

  ''' <summary>
  ''' Returns False at the first missing required value: the property ID, the end date, the address
  ''' text (checked only for Nothing) or the start date. It returns True only when all four are
  ''' present.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields
      If Not .TaxCapitalGainPropertyID.HasValue Then
        Return False
      End If

      If Not .EndDateDatePicker.Value.HasValue Then
        Return False
      End If

      If .PropertyShortAddressTextBox.Value Is Nothing Then
        Return False
      End If

      If Not .StartDateDatePicker.Value.HasValue Then
        Return False
      End If

    End With

    Return True
  End Function

  ''' <summary>
  ''' No rental-period ID means a new record (Add) and an ID means Edit, so exactly one flag is
  ''' true.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(Not .TaxCapitalGainPropertyRentalPeriodID.HasValue, .TaxCapitalGainPropertyRentalPeriodID.HasValue)
    End With
  End Function

  ''' <summary>
  ''' Configuration.Refresh calls this right after Main_RefreshControlPermissions. The permission
  ''' state is reset before being reapplied, in that order, for both Save and Delete.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        '//-- reset the state of permissions
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        '//-- reapply the permission types
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Runs only when Save is allowed and Main_PreSave passes, and a failed save leaves the screen as
  ''' it was. After a successful save, IsCloseOnSave (default True) closes the dialog with OK.
  ''' Otherwise the screen is reloaded, either for the same record or, with IsResetOnSave, as a
  ''' reset.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim returnValue As Boolean = True
    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
        If _cfg.DataBinder.Main_PreSave() Then
          '//-- call the save routine
          Dim saved As Boolean = _cfg.DataBinder.Main_Save()

          If saved And returnValue Then

            If _cfg.IsCloseOnSave Then
              '//-- if in edit mode lets close the parent modal
              _cfg.DialogForm.DialogResult = DialogResult.OK

            Else
              '//-- Save changes in place, no refresh
              If Not _cfg.IsResetOnSave Then
                ' Clearing IsInitialised makes Refresh reload the controls from data.
                _cfg.IsInitialised = False
                ' Copies the current record ID into the spawn parameters so the reload targets
                ' that record.
                _cfg.SpawnParameters.TaxCapitalGainPropertyRentalPeriodID = .TaxCapitalGainPropertyRentalPeriodID
                _cfg.Refresh()
              End If
            End If

          End If

          '//-- save changes and clear out screen, restart with new instance
          If saved And returnValue Then
            ' Reloads without writing the record ID into the spawn parameters.
            If _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If

        End If
      End If
    End With
  End Sub

  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Closes without a prompt, even when the form is dirty.
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

  Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
          ' Declining the prompt or a failed Delete leaves the dialog open, and only a successful
          ' delete returns OK.
          If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
              If _cfg.DataBinder.Delete() Then _cfg.DialogForm.DialogResult = DialogResult.OK
          End If
      End With
  End Sub


End Class
End Namespace
