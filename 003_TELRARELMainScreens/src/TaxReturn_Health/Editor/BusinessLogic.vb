' Handles user interaction for the health-answer editor dialog: keyboard shortcuts, combo box
' changes, and the Save and Cancel clicks wired up by Controller. It also sets which controls are
' enabled or read-only. Everything goes through the shared Configuration in _cfg for fields, data
' binder and dialog form. Configuration.Refresh calls Main_RefreshControlPermissions before
' RefreshState. Handlers record failures with SetAbortAndClose, and their Finally blocks raise
' MainForm.ScreenCriticalError once the abort flag is set.
#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict Off

#End Region

#Region " Imports Statements "

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

#End Region

Namespace TaxReturn_Health.Editor

  Public Class BusinessLogic

#Region " Class Level Variables "

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only RefreshState replaces this snapshot, so it holds the default all-False State until the
    ''' first refresh.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region " Constructor "

    Public Sub New(config As Configuration)

      _cfg = config

    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Perform any screen level Key processing.
    ''' </summary>
    ''' <remarks>This is called from within the MainForm.Keydown method</remarks>
    Public Sub KeyDown(e As KeyEventArgs)

      Try

        With _cfg

          ' F7 moves focus backward and F8 forward; SelectNextControl wraps through tab stops
          ' only, so focus cycles past the last control.
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            ' F12 and F11 only highlight their buttons, whereas Alt+S and Alt+C below actually
            ' invoke the click handlers.
            _cfg.Fields.MainSaveButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' The permission check stops the shortcut from saving while Save is disabled or
            ' read-only; MainSaveButton_Click repeats the same check.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

          End If

        End With

      Catch scrEx As ScreenDataException

        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#End Region

    Public Sub HealthYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          ' Any change of answer marks the data dirty and recomputes permissions straight away, so
          ' Save becomes enabled without a full refresh.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)

        End With

      Catch scrEx As ScreenDataException

        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Recomputes the modal permissions of Save and Cancel from the binder's dirty flag alone; the
    ''' arguments do not affect the result.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields

#Disable Warning BC42030
        Dim _Dirty As Boolean = _cfg.DataBinder.IsDirty
        Dim _Validating As Boolean = True
#Enable Warning BC42030

        Static lastResult_IsDirty As Boolean

        If _Dirty <> lastResult_IsDirty Then
          lastResult_IsDirty = _Dirty
        End If

        ' _Validating is always True, so Save is enabled exactly when the data is dirty, e.g.
        ' after a combo change it turns Enabled and after a reload it turns Disabled.
        If _Dirty AndAlso _Validating Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        'We need to ensure the text of the cancel button is correct
        If Not _Dirty Then
          ' While dirty the caption becomes "&Cancel", giving it an Alt+C mnemonic; otherwise it
          ' returns to its default. Cancel stays enabled in both cases.
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

      End With

    End Sub

#Region " State Code "

    ''' <summary>
    ''' Provides GetState
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields

        ' Add is True when no TaxReturnID exists and Edit otherwise, so exactly one of them is
        ' set. Both flags count only when ExactMatch against True succeeds.
        Return New State(
          Not .TaxReturnID.HasValue,
          .TaxReturnID.HasValue,
          GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
          GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
        )

      End With

    End Function

    ''' <summary>
    ''' Reset the state engine
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields

          Me._currentState = GetState()

          ' State permissions are reset first so a read-only setting from an earlier state does
          ' not persist. Example: a final return with valid nationality makes the combo and Save
          ' read-only.
          .MainSaveButton.ControlPermissions.ResetState()
          .HealthYNAnswerIDComboBox.ControlPermissions.ResetState()

          If Me._currentState.IsNotValidNationality Then
            .HealthYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If
          If Me._currentState.TaxReturnStatusID_IsFinal Then
            .HealthYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If Me._currentState.IsNotValidNationality Then
            .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If
          If Me._currentState.TaxReturnStatusID_IsFinal Then
            .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          ' ApplyPermissionType pushes the computed permissions onto the actual controls and must
          ' come after the state rules above.
          .HealthYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch scrEx As ScreenDataException

        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#End Region

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      ' allowClose is never changed here, so the outcome depends only on isSaved.
      Dim allowClose As Boolean = True

      With _cfg.Fields

        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          ' Main_Save runs only if Main_PreSave returns True.
          If _cfg.DataBinder.Main_PreSave Then

            Dim isSaved As Boolean = _cfg.DataBinder.Main_Save

            If isSaved And allowClose Then
              ' Close-on-save is the default and ends the dialog with OK. Otherwise the screen
              ' reloads with the saved TaxReturnID; clearing IsInitialised makes Refresh reload
              ' the controls from data.
              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
              ElseIf Not _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                _cfg.Refresh()
              End If
            End If

            ' Reset-on-save reinitialises without changing SpawnParameters, and this check runs
            ' whether or not close-on-save is set.
            If isSaved And allowClose AndAlso
              _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If

          End If

        End If

      End With

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        ' Cancel does no dirty check; it sets the Cancel result and closes at once.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()

      End With

    End Sub


  End Class

End Namespace
