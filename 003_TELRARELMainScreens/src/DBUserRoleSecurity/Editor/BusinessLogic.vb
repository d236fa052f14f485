Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports TELRAREL.Common

Namespace DBUserRoleSecurity.Editor
  Public Class BusinessLogic
    ''' <summary>
    ''' The configuration supplies the fields, data binder, dialog form and abort handling used by
    ''' every method below.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Private _currentState As State

#Disable Warning IDE1006 ' Naming Styles
    Private _isDirty As Boolean
#Enable Warning IDE1006 ' Naming Styles

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Public Sub KeyDown(ByVal e As KeyEventArgs)
      With _cfg
        Try
          ' Code for associating control key combinations to controls here...
          If e.KeyCode = Keys.F7 Then
            ' F7 and F8 pass opposite direction flags to move focus from the active control.
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            ' F12 and F11 only highlight the buttons. Saving or cancelling needs Alt+S, Alt+C or a
            ' click.
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' Alt+S acts only while the save button is Enabled. Select moves focus to the button
            ' before the click handler runs.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              _cfg.Fields.MainSaveButton.Select()
              _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            ' Alt+C acts only while the cancel button is Enabled. Main_RefreshControlPermissions
            ' always enables it, so this normally closes the dialog.
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              _cfg.Fields.MainCancelButton.Select()
              _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        Catch ex As Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' The screen reports a critical error only when one of the catch blocks flagged an
          ' abort.
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Every field handler below marks the data dirty and then recomputes the save and cancel
    ''' buttons. A new editable field needs the same pair, or the save button will not track its
    ''' changes.
    ''' </summary>
    Public Sub PermissionTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg
        Try
          With .Fields
            ' Business Rules for setting dirty state, performing actions etc. go here...
            _cfg.DataBinder.IsDirty = True

            ' Do not remove the below line unless the entire screen doesn't change state with this control
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.RefreshControlPermissions)
          End With
        Catch ex As Structures.ScreenDataException
          .SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          .SetAbortAndClose(ex)
        Finally
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' The save button is Enabled only when the data is dirty and Main_IsValid passes, and Hidden
    ''' otherwise. The cancel button is always Enabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields
        ' cache current dirty state
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' set state validity
        Dim isValid As Boolean = True
        If Not Main_IsValid() Then
          isValid = False
        End If

        ' Code which changes the state as the fields are populated/reset goes here...
        If isDirty <> _isDirty Then _isDirty = isDirty

        ' Code which changes the permission type of the save/cancel button goes here...
        If isDirty AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If
        ' While clean, the button keeps its default caption. Once dirty it reads Cancel, with the
        ' ampersand marking C as its access key.
        If Not isDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      End With
    End Sub

    ''' <summary>
    ''' Every mandatory field is checked here, or save enables without it.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        ' This function must include all mandatory fields to determine the save button state
        If Not .PermissionTypeIDComboBox.SelectedValue.HasValue Then Return False
        Return True
      End With
    End Function

    ''' <summary>
    ''' A record without a DBUserRoleSecurityID is new and one with an ID is being edited. The two flags
    ''' passed are always opposite, so exactly one is true.
    ''' </summary>
    Protected Function GetState() As State
      Dim f As Fields = _cfg.Fields
      Return New State(Not f.DBUserRoleSecurityID.HasValue,
                       f.DBUserRoleSecurityID.HasValue)
    End Function

    Public Sub RefreshState()
      Try
        With _cfg.Fields
          ' set the state definition
          _currentState = Me.GetState()

          ' reset the permission types
          .MainSaveButton.ControlPermissions.ResetState()

          ' change the permission types according to the state

          ' Apply permission types for those controls which are assigned state changes in the screen
          ' The save button is reset and reapplied here, but its Enabled or Hidden state comes
          ' from ModalPermissionType in Main_RefreshControlPermissions.
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim save As Boolean = True
      With _cfg.Fields
        ' Alt+S in KeyDown calls this directly with Nothing arguments, so this check is the only
        ' gate. The button is Hidden unless the data is dirty and valid, and then nothing is
        ' saved.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
          ' Main_Save is attempted only when Main_PreSave returns True. A False result leaves the
          ' screen open and unchanged.
          If _cfg.DataBinder.Main_PreSave() Then
            Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()
            If saveResult And save Then
              ' When IsCloseOnSave and IsResetOnSave are both set, this sets DialogResult OK and
              ' the block below still clears IsInitialised and refreshes.
              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
              Else
                ' When neither close nor reset is set, the just-saved DBUserRoleSecurityID goes into
                ' SpawnParameters, so the refresh reloads that record in edit state.
                If Not _cfg.IsResetOnSave Then
                  _cfg.IsInitialised = False
                  _cfg.SpawnParameters.DBUserRoleSecurityID = .DBUserRoleSecurityID
                  _cfg.Refresh()
                End If
              End If
            End If
            ' The reset path refreshes without copying DBUserRoleSecurityID into SpawnParameters.
            If saveResult And save AndAlso _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Closing here does not check for unsaved changes. Any dirty edits are discarded with a Cancel
    ''' result.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg
        Dim f As Fields = .Fields

        .DialogForm.DialogResult = DialogResult.Cancel
        .DialogForm.Close()
      End With
    End Sub

  End Class


End Namespace
