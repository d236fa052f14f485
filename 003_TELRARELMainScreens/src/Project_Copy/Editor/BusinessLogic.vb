' Handles the project copy editor's user actions: hotkeys, client selection, value changes, save
' and cancel. Each value-change handler marks the data binder dirty and then calls
' Main_RefreshControlPermissions. That method gives the save button the Add permission only while
' there are unsaved changes, so MainSaveButton_Click and Alt+S act only on a dirty form. A save
' goes through the data binder's Main_PreSave and Main_Save and then recalculates project totals
' for the chosen client. Handlers report failures through the configuration's abort-and-close
' flag, and their Finally blocks raise a critical screen error whenever that flag is set.
Imports RalnoRo.WinForms.Settings

Namespace Project_Copy.Editor
Public Class BusinessLogic
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Shared configuration that created this object; it gives access to the fields, data binder,
  ''' dialog form and the other parts of the screen.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property
  ''' <summary>
  ''' Set only by RefreshState; until that first runs, it is the default State with both flags
  ''' False.
  ''' </summary>
  Private _currentState As State

  ''' <summary>
  ''' Alt+S and Alt+C act only when the target button's current permission is Add, so a save that is
  ''' not permitted cannot be started from the keyboard.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        ' F7 moves focus to the previous tab-stop control and F8 to the next, wrapping at the
        ' ends.
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()

        ElseIf e.Alt And e.KeyCode = Keys.S Then
          ' Focus moves to the button first, then the click handler is called directly with no
          ' sender or event arguments.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Add Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If

        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()

        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Add Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If

      End With
    Catch ex As Common.Structures.ScreenDataException
      ' Screen data exceptions pass on their own message, parameter text and user message; any
      ' other exception is recorded with only the exception itself.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "KeyDown")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "KeyDown")
    Finally
      ' Runs after either catch, so an abort flagged while handling the key ends in a critical
      ' screen error.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Opens the client selector as a dialog, with its main list active only when no project ID is
  ''' loaded; a Cancel result leaves the current client unchanged.
  ''' </summary>
  Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Dim selected = MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.Main_IsActive = (_cfg.Fields.ProjectID Is Nothing), .ClientID = Nothing})
      If selected.Result <> DialogResult.Cancel Then
        Dim previousClientID As Integer? = .ClientID
        ' Events are suppressed while the ID and displayed name are written, so the selector's own
        ' TextChanged does not fire mid-update; it is raised once below, and only if the ID
        ' changed.
        WFSV.IsSuppressEvents = True
        .ClientID = DirectCast(selected.Fields, Client.Selector.Fields).ClientID
        .ClientIDSelector.Value = DirectCast(selected.Fields, Client.Selector.Fields).ClientName
        WFSV.IsSuppressEvents = False
        ' With nullable operands, <> yields Nothing when either side is Nothing, and If treats
        ' that as False, so the two extra clauses catch a change to or from no client. Example:
        ' previous Nothing and new 5 fail the first test but pass the second.
        If previousClientID <> .ClientID OrElse (previousClientID Is Nothing AndAlso .ClientID IsNot Nothing) OrElse (previousClientID IsNot Nothing AndAlso .ClientID Is Nothing) Then
          Call _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
        End If
      End If
    End With
  End Sub


  ''' <summary>
  ''' Any edit marks the form dirty and re-evaluates button permissions, which enables save.
  ''' </summary>
  Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "ClientIDSelector_TextChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "ClientIDSelector_TextChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same dirty-marking as the client selector, applied to the source tax year.
  ''' </summary>
  Public Sub CopyFromTaxYearComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "CopyFromTaxYearComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "CopyFromTaxYearComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same dirty-marking, applied to the target tax year.
  ''' </summary>
  Public Sub CopyToTaxYearComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "CopyToTaxYearComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "CopyToTaxYearComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Derives button state from the data binder's dirty flag: a dirty form gives save the Add
  ''' permission, and a clean one denies it. Cancel is always permitted, and its caption becomes
  ''' &amp;Cancel while there are changes and returns to its default when the form is clean.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim isOK As Boolean = True
      If isDirty <> Main_Dirty Then
        Main_Dirty = isDirty
      End If

      If isDirty AndAlso isOK Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Add
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Access_Denied
      End If

      If Not isDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Add
    End With
  End Sub

  ''' <summary>
  ''' Last dirty value seen by Main_RefreshControlPermissions.
  ''' </summary>
  Private Main_Dirty As Boolean

  ''' <summary>
  ''' Add is True when no project ID is loaded and Edit is True otherwise, so exactly one of the two
  ''' is set.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(.ProjectID Is Nothing, .ProjectID IsNot Nothing)
    End With
  End Function

  ''' <summary>
  ''' Recomputes the state, then resets and reapplies the save button's permissions so the button
  ''' matches them.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields

        _currentState = GetState()

        With .MainSaveButton.ControlPermissions
          .ResetState()

          .ApplyPermissionType()
        End With

      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "RefreshState")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "RefreshState")
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Does nothing unless save currently has the Add permission, which is granted only while the
  ''' form is dirty; a False result from Main_PreSave stops before anything is written.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim isOk As Boolean = True
    Dim isOk_Totals As Boolean = False
    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Add Then
      If _cfg.DataBinder.Main_PreSave Then
        Dim result = _cfg.DataBinder.Main_Save()
        If result Then
          isOk_Totals = True
        End If
        ' On success with the default IsCloseOnSave of True, the dialog result becomes OK; if both
        ' flags are False, the screen is re-initialised and refreshed in place.
        If result And isOk Then
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If
        ' Totals are recalculated after every successful save, even when the dialog result has
        ' just been set to OK.
        If isOk_Totals Then
          _cfg.BusinessLogic.Project_CalcTotals()
        End If
        ' With reset-on-save, the refresh runs only after the totals recalculation.
        If result And isOk AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Sets a Cancel result and closes the dialog whatever the dirty flag holds.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

  ''' <summary>
  ''' Runs the totals procedure for the selected client and returns whether it succeeded. Validation
  ''' failures are only shown to the user; other failures are also logged before the message box
  ''' appears.
  ''' </summary>
  Friend Function Project_CalcTotals() As Boolean
    With _cfg.Fields
      Dim result As Common.DAL.Framework.ProcResult
      Dim isOK As Boolean = True

      result = Common.Helpers.RENNONOR.DataLayer.Project_CalcTotals.Execute(Nothing, .ClientID, False, False, Nothing)
      If Not result.Success Then
        isOK = False
        If result.IsNotValidation Then
          'log the error
          Call MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\BusinessLogic.vb", "Project_CalcTotals")
        End If
        Call RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
      End If

      Return isOK
    End With
  End Function


End Class
End Namespace
