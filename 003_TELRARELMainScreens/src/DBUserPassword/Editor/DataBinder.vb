Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Namespace DBUserPassword.Editor
  ''' <summary>
  ''' Sends the password change to the Security web service.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set to True by PasswordTextBox_TextChanged. It is cleared by RefreshControls and by a
    ''' successful Main_Save.
    ''' </summary>
    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        'suppress events during update
        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
          ' The screen keeps this ID, but Main_Save identifies the user by Main.SignIn.UserName,
          ' not by this value.
          .DBUserID = _cfg.SpawnParameters.DBUserID
          .OldPasswordTextBox.Value = Nothing
          .NewPasswordTextBox.Value = Nothing
          .ConfirmPasswordTextBox.Value = Nothing
        End If

        'screen refresh complete
        WFSV.IsSuppressEvents = False
        ' Cleared after the boxes are emptied, so the refresh itself never leaves the screen
        ' dirty.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function GetScreenSubTitle() As String
      Return WFSV.CurrentUser?.DisplayName
    End Function

    ''' <summary>
    ''' The change goes ahead only when no messages are collected.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        If String.IsNullOrEmpty(.OldPasswordTextBox.Value) Then errMessages.Add("Please enter your current Password")
        If String.IsNullOrEmpty(.NewPasswordTextBox.Value) Then errMessages.Add("Please enter the new Password")
        ' The comparison is ordinal, so case counts: "Secret" and "secret" do not match. An empty
        ' current password plus a mismatch gives two messages, shown in one box joined by CR LF.
        If Not String.Equals(.NewPasswordTextBox.Value, .ConfirmPasswordTextBox.Value, StringComparison.Ordinal) Then errMessages.Add("The new Password and its confirmation do not match")

        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        Return errMessages.Count = 0
      End With
    End Function

    ''' <summary>
    ''' The Security web service checks the current password; a refusal is shown and gives False.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' The old password goes to the service along with the new one, and the service does the
        ' checking. A critical error result gives False, and BusinessLogic then returns focus to
        ' the current password box.
        Dim result As TELRAREL.Common.Structures.JobHelperResult = SecurityHelper.ChangeUserPassword(Main.SignIn.UserName, .OldPasswordTextBox.Value, .NewPasswordTextBox.Value)
        If result.IsCriticalError Then
          MessageBoxHelper.ShowOK(result.CriticalErrorMessage)
          Return False
        End If
        ' The activity log entry is written only after the service accepts the change.
        WFSV.LogUserActivity.Invoke("Password changed")
        MessageBoxHelper.ShowOK("Your password has been changed")
        IsDirty = False
        Return True
      End With
    End Function

  End Class
End Namespace
