Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Namespace Login_Full.Editor
  ''' <summary>
  ''' Moves the database, user name and password between the screen and the sign-in.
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
          .ServerTextBox.Value = _cfg.SpawnParameters.Server
          .DatabaseTextBox.Value = _cfg.SpawnParameters.Database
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
    ''' The program's name; the database is chosen on this screen.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      Return RENNONOR.AppDisplayName
    End Function

    ''' <summary>
    ''' The log in goes ahead only when no messages are collected.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        If String.IsNullOrWhiteSpace(.ServerTextBox.Value) Then errMessages.Add("Please enter the Server")
        If String.IsNullOrWhiteSpace(.DatabaseTextBox.Value) Then errMessages.Add("Please enter the Database")
        If String.IsNullOrWhiteSpace(.UserNameTextBox.Value) Then errMessages.Add("Please enter your User Name")
        If String.IsNullOrEmpty(.PasswordTextBox.Value) Then errMessages.Add("Please enter your Password")

        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        Return errMessages.Count = 0
      End With
    End Function

    ''' <summary>
    ''' Connects to the database named, then signs in; a refusal has already been shown to the user
    ''' when this returns False. The database login is the one in the settings.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim connectionError As String = Main.SignIn.OpenDataLayer(.ServerTextBox.Value.Trim, .DatabaseTextBox.Value.Trim, My.Settings.DBUserName, My.Settings.DBPassword)
        If connectionError IsNot Nothing Then
          MessageBoxHelper.ShowOK($"Could not connect to the database:{vbCrLf}{vbCrLf}{connectionError}")
          Return False
        End If
        Dim isSignedIn As Boolean = Main.SignIn.Verify(.UserNameTextBox.Value.Trim, .PasswordTextBox.Value)
        If isSignedIn Then
          IsDirty = False
        Else
          .PasswordTextBox.Value = Nothing
        End If
        Return isSignedIn
      End With
    End Function

  End Class
End Namespace
