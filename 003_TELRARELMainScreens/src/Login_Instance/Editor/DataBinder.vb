Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Namespace Login_Instance.Editor
  ''' <summary>
  ''' Moves the user name and password between the screen and the sign-in, and sends the password
  ''' reset request.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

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
          .UserNameTextBox.Value = _cfg.SpawnParameters.UserName
          .PasswordTextBox.Value = Nothing
        End If

        'screen refresh complete
        WFSV.IsSuppressEvents = False
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' The program's name and the database signed in to.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      Return $"{RENNONOR.AppDisplayName} - {RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database}"
    End Function

    ''' <summary>
    ''' The log in goes ahead only when no messages are collected.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        If String.IsNullOrWhiteSpace(.UserNameTextBox.Value) Then errMessages.Add("Please enter your User Name")
        If String.IsNullOrEmpty(.PasswordTextBox.Value) Then errMessages.Add("Please enter your Password")

        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        Return errMessages.Count = 0
      End With
    End Function

    ''' <summary>
    ''' Signs in; a refusal has already been shown to the user when this returns False.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim isSignedIn As Boolean = Main.SignIn.Verify(.UserNameTextBox.Value.Trim, .PasswordTextBox.Value)
        If isSignedIn Then
          IsDirty = False
        Else
          .PasswordTextBox.Value = Nothing
        End If
        Return isSignedIn
      End With
    End Function

    ''' <summary>
    ''' Asks the Security web service to send a password reset for the user name typed in.
    ''' </summary>
    Public Sub PasswordReset()
      With _cfg.Fields
        If String.IsNullOrWhiteSpace(.UserNameTextBox.Value) Then
          MessageBoxHelper.ShowOK("Please enter your User Name")
          Exit Sub
        End If
        Dim result As TELRAREL.Common.Structures.JobHelperResult = SecurityHelper.PasswordReset(.UserNameTextBox.Value.Trim, Main.SignIn.SecurityWebServiceURL)
        If result.IsCriticalError Then
          MessageBoxHelper.ShowOK(result.CriticalErrorMessage)
        Else
          MessageBoxHelper.ShowOK("A password reset has been requested; you will receive an email with your new password")
        End If
      End With
    End Sub

  End Class
End Namespace
