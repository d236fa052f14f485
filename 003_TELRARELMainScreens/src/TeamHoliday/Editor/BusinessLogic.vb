Imports RalnoRo
Imports TELRAREL.Common.Structures

Namespace TeamHoliday.Editor
  ''' <summary>
  ''' Screen logic of the public holiday editor: edits mark the screen dirty, Save and Delete go through
  ''' the data binder, and Delete is only offered for a saved holiday.
  ''' </summary>
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced on each RefreshState call; only its Add flag is read in this class.
    ''' </summary>
    Private _currentState As State

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' F11 and F12 highlight Cancel and Save, and Alt+S and Alt+C press them.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      ' Any exception from a shortcut is routed into the screen's abort path, the same way
      ' Configuration handles failures during Initialise and Refresh.
      Try
        With _cfg.Fields
          If e.KeyCode = Keys.F12 Then
            .MainSaveButton.Highlight()
          ElseIf e.Alt AndAlso e.KeyCode = Keys.S Then
            ' Alt+S acts only while Save is granted, but Alt+C acts unconditionally.
            ' MainSaveButton_Click repeats the permission check, so a disabled Save does nothing
            ' either way.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Granted Then
              .MainSaveButton.Select()
              ' The handlers ignore their sender and e arguments, so passing Nothing is enough to
              ' run them from the keyboard.
              MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            .MainCancelButton.Highlight()
          ElseIf e.Alt AndAlso e.KeyCode = Keys.C Then
            .MainCancelButton.Select()
            CancelButton_Click(Nothing, Nothing)
          End If
        End With
      Catch sdx As ScreenDataException
        _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' The error is reported only if one of the catches above set the abort flag.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub HolidayDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
      MarkDirty()
    End Sub

    Public Sub HolidayNameTextBox_TextChanged(sender As Object, e As EventArgs)
      MarkDirty()
    End Sub

    Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      MarkDirty()
    End Sub

    ''' <summary>
    ''' Any edit sets the dirty flag without comparing to the loaded value, so typing a value back
    ''' to its original still leaves the screen dirty and Save open.
    ''' </summary>
    Private Sub MarkDirty()
      _cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Normal)
    End Sub

    ''' <summary>
    ''' Save is granted only while there are unsaved changes and every required (*) value is given;
    ''' Cancel is always granted.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As WinForms.Constants.UserInteractionType = WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields
        ' For example, a dirty screen whose HolidayNameTextBox.Value is Nothing fails
        ' Main_IsValid, so Save is disabled and the Cancel caption is reset.
        If _cfg.DataBinder.IsDirty AndAlso Main_IsValid() Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Granted
          ' The ampersand makes C the mnemonic, matching the Alt+C shortcut in KeyDown.
          .MainCancelButton.Caption = "&Cancel"
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
          .MainCancelButton.ResetCaption()
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Granted
      End With
    End Sub

    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        ' The date picker and the combo box expose nullable values, so HasValue is the test for a
        ' required entry. For the name, only Nothing fails.
        If Not .HolidayDateDatePicker.Value.HasValue Then Return False
        If .HolidayNameTextBox.Value Is Nothing Then Return False
        If Not .LocationIDComboBox.SelectedValue.HasValue Then Return False
        Return True
      End With
    End Function

    Protected Function GetState() As State
      With _cfg.Fields
        ' Add and Edit are derived from the same test, so exactly one of them is true: a record
        ' without a TeamHolidayID is new.
        Return New State(Not .TeamHolidayID.HasValue, .TeamHolidayID.HasValue)
      End With
    End Function

    ''' <summary>
    ''' A holiday that is not saved yet cannot be deleted.
    ''' </summary>
    Public Sub RefreshState()
      With _cfg.Fields
        _currentState = GetState()
        ' ResetState comes first so a Hidden state set while adding does not persist once the
        ' record has an ID. ApplyPermissionType then makes the result take effect.
        .MainDeleteButton.ControlPermissions.ResetState()
        If _currentState.Add Then .MainDeleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Save runs only if the button is granted and Main_PreSave passes. If either check fails,
        ' nothing is written and the dialog stays as it is.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Granted OrElse Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
        If Not _cfg.DataBinder.Main_Save() Then Exit Sub
        If _cfg.IsCloseOnSave Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        Else
          ' When the dialog stays open, clearing IsInitialised forces Refresh to reload the
          ' controls. Copying TeamHolidayID into SpawnParameters first makes the reload use the
          ' current ID. RefreshState then shows Delete if that ID has a value.
          _cfg.IsInitialised = False
          _cfg.SpawnParameters.TeamHolidayID = .TeamHolidayID
          _cfg.Refresh()
        End If
      End With
    End Sub

    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
      ' Any answer other than Yes leaves the record and the dialog untouched.
      If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this public holiday?", False) <> DialogResult.Yes Then Exit Sub
      ' If Delete returns False, the dialog stays open.
      If _cfg.DataBinder.Delete() Then _cfg.DialogForm.DialogResult = DialogResult.OK
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      ' Cancel closes without checking the dirty flag, so unsaved changes are dropped.
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      ' DialogResult is set before Close, so the caller sees Cancel as the result.
      _cfg.DialogForm.Close()
    End Sub

  End Class
End Namespace
