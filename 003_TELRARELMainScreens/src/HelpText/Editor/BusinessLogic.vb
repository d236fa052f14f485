' Event handlers and rules for a help-text editor dialog: each edit marks the shared DataBinder
' dirty and re-runs Main_RefreshControlPermissions, which enables Save only when the screen is
' dirty and Main_IsValid passes. RefreshState derives a State from the loaded record and disables
' the file buttons when no file is linked. The toolbar methods save, delete or cancel through
' DataBinder and close or reload the dialog through the shared Configuration. Most handlers route
' any exception into SetAbortAndClose, and their Finally blocks raise ScreenCriticalError once the
' abort flag is set.
Option Explicit On

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Interface
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Main.Screens.DBCaptionKeyword.Editor
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.ResponseWrappers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Namespace HelpText.Editor

#Region "Class"
Public Class BusinessLogic

#Region "Fields"

  ''' <summary>
  ''' Shared screen context that every handler reads and writes: fields, data binder, dialog form,
  ''' spawn parameters and the abort flag.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

  ''' <summary>
  ''' Assigned only by RefreshState, through its backing field _currentState.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State

#End Region

#Region "Constructors"

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Main_"

  Public Sub MAIN_ADDDBCAPTIONKEYWORDBUTTON_Click(sender As Object, e As EventArgs)
    Dim fieldHelper = _cfg.Fields

    ' Opens the caption keyword editor as a modal dialog and waits for its result.
    Dim result = App.MainForm.OpenDialog(GetType(DBCaptionKeyword.Editor.Configuration), New DBCaptionKeyword.Editor.SpawnParameters())
    ' Reloads only when this screen holds no unsaved edits, so adding a keyword cannot discard the
    ' user's changes. It then reloads when the dialog was not cancelled, or when it reported
    ' row-version validation even though it was cancelled.
    If Not _cfg.DataBinder.IsDirty Then
      If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
        _cfg.Refresh()
      End If
    End If

  End Sub

  Public Sub Main_ViewFileRefIDButton_Click(sender As Object, e As EventArgs)
    MainFormHelpers.ViewItem(_cfg.Fields.FileRefID)
  End Sub

  Public Sub Main_SelectFileButton_Click(sender As Object, e As EventArgs)
    Dim fields = _cfg.Fields

    Try
      ' Hands the click to the screen's custom methods and keeps their result in the
      ' configuration, so any message they return is shown to the user.
      _cfg.CustomMethodResult = _cfg.CustomMethods.Main_SelectFileButton_Click(sender, e)
      If _cfg.CustomMethodResult.HasMessage Then
        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\HelpText\HelpText.Editor\BusinessLogic.vb", "Main_SelectFileButton_Click")
    End Try

  End Sub

  Public Sub Main_ClearFileButton_Click(sender As Object, e As EventArgs)
    Dim fields = _cfg.Fields

    Try
      ' Same pattern as the select-file handler: custom methods do the work and any user message
      ' they return is shown.
      _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ClearFileButton_Click(sender, e)
      If _cfg.CustomMethodResult.HasMessage Then
        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\HelpText\HelpText.Editor\BusinessLogic.vb", "Main_ClearFileButton_Click")
    End Try

  End Sub

#End Region

#Region "Control Events"

#Region "Toolbar / Shortcut"

  Public Sub KeyDown(e As KeyEventArgs)

    Try

      With _cfg
        '  Next Control
        If e.KeyCode = Keys.F7 Then
          ' F7 moves focus forward and F8 moves it back, starting from the control that currently
          ' has focus.
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          '  Previous Control
        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          '  Highlight Save
        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
          'Save
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          '  Highlight Cancel
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
          'Cancel
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Runs on success too, so an abort flag that is already set on the configuration also
      ' triggers the critical-error screen.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try


  End Sub

#End Region

#Region "Main"

  Public Sub FileRefID_TextChanged(sender As System.Object, e As System.EventArgs)

    Try
      With _cfg.Fields
        ' Looks up the linked FileRef row by ID and shows its full name. With no ID, the name box
        ' is cleared.
        If .FileRefID.HasValue Then
          .FileRefFullNameTextBox.Value = RENNONOR.DataLayer.FileRef.Get(.FileRefID).GetSingleValue(Of String)(FileRef.Fields.FILEREFFULLNAME)
        Else
          .FileRefFullNameTextBox.Value = Nothing
        End If
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub HelpTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

    Try

      With _cfg.Fields

        ' Mark the record as dirty
        _cfg.DataBinder.IsDirty = True

        ' Update Control Permissions
        Main_RefreshControlPermissions(UserInteractionType.Change)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub IsActiveCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

    Try

      With _cfg.Fields

        ' Mark the record as dirty
        _cfg.DataBinder.IsDirty = True

        ' Update Control Permissions
        Main_RefreshControlPermissions(UserInteractionType.Change)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub VideoURLTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

    Try

      With _cfg.Fields

        ' Mark the record as dirty
        _cfg.DataBinder.IsDirty = True

        ' Update Control Permissions
        Main_RefreshControlPermissions(UserInteractionType.Change)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

#End Region

#End Region

#Region "Control Permissions"

  Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
    ' A Static local, kept per instance across calls and starting at False. The view button
    ' permission is written only when the dirty flag differs from the last value seen, so a first
    ' call on a clean screen leaves it unchanged.
    Static g_LastDirty As Boolean

    With _cfg.Fields

      ' Flags the current screen dirty status
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

      ' Flags if the screen data is valid
      Dim isValid As Boolean = True
      If Not Main_IsValid() Then
        isValid = False
      End If


      ' View File Submenu
      ' The buttons on this submenu are NOT supposed to be disabled when screen is in read only mode
      If isDirty <> g_LastDirty Then
        g_LastDirty = isDirty
        ' While there are unsaved edits, viewing the linked file is disabled.
        Dim viewPermission As PermissionType = If(isDirty, PermissionType.Disabled, PermissionType.Enabled)
        .Main_ViewFileRefIDButton.ControlPermissions.ModalPermissionType = viewPermission
      End If

      ' Save button
      If isDirty AndAlso isValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If

      ' Cancel button
      If Not isDirty Then
        ' A clean screen shows the button's default caption, while a dirty one shows "&Cancel".
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If

      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

      ' Delete button
      If .HelpTextID IsNot Nothing Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If

    End With

  End Sub

#Region "Validation"

  ''' <summary>
  ''' Screen level validation
  ''' </summary>
  Public Function Main_IsValid() As Boolean

    ' Requires both a CaptionID and a help text value that is not Nothing. Any other field may be
    ' empty.
    With _cfg.Fields

      If .CaptionID Is Nothing Then
        Return False
      End If

      If .HelpTextTextBox.Value Is Nothing Then
        Return False
      End If

      Return True

    End With

  End Function

  Protected Function GetState() As State

    With _cfg.Fields

      ' The first two flags are opposites, both derived from whether HelpTextID is Nothing. The
      ' third compares HasFileRefID with False through GeneralHelpers.ExactMatch.
      Return New State(If(.HelpTextID Is Nothing, True, False),
        If(.HelpTextID Is Nothing, False, True),
        GeneralHelpers.ExactMatch(.HasFileRefID, False))

    End With

  End Function

#End Region

#End Region

#Region "State"

  Public Sub RefreshState(Optional sender As Object = Nothing)

    Try

      With _cfg.Fields

        _currentState = GetState()

        'Reset Control Permissions
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()

        .Main_ViewFileRefIDButton.ControlPermissions.ResetState()
        .Main_ClearFileButton.ControlPermissions.ResetState()

        If _currentState.HasNoFileRefID Then .Main_ViewFileRefIDButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.HasNoFileRefID Then .Main_ClearFileButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

        ' Applying last combines the state permissions set above with the modal permissions set by
        ' Main_RefreshControlPermissions.
        .Main_ViewFileRefIDButton.ControlPermissions.ApplyPermissionType()
        .Main_ClearFileButton.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

#End Region

#Region "Toolbar"

  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim success As Boolean = True

    With _cfg.Fields

      ' Saves only when Save is enabled and Main_PreSave agrees. A False from either leaves the
      ' dialog open and unchanged.
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then

        Dim result = _cfg.DataBinder.Main_Save()

        If result And success Then
          ' Close-on-save ends the dialog with OK. Otherwise, unless reset-on-save is set, the
          ' saved HelpTextID is put into the spawn parameters and the screen is reinitialised, so
          ' it reloads the same record.
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = DialogResult.OK
          Else
            If Not _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.SpawnParameters.HelpTextID = .HelpTextID
              _cfg.Refresh()
            End If
          End If
        End If
        If result And success Then
          ' Reset-on-save reinitialises without carrying the ID over. This runs even after
          ' close-on-save has set the dialog result.
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If
      End If
    End With

  End Sub

  Public Sub CancelButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      ' Closes without checking for unsaved edits, so any pending changes are dropped.
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With

  End Sub

  Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      Dim warningText = "Are you sure you want to delete this record and all associated data?"
      ' The dialog result is set to OK only when the user confirms and DataBinder.Delete reports
      ' success. A refused or failed delete keeps the dialog open.
      If MessageBoxHelper.ShowYesNo(warningText, False) = DialogResult.Yes Then
        If _cfg.DataBinder.Delete() Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If
      End If
    End With

  End Sub

#End Region

End Class
#End Region

End Namespace
