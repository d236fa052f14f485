Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Namespace Login_TwoFactorValidate.Editor
  ''' <summary>
  ''' Sends the sign-in again with the access code the user typed.
  ''' </summary>
  Public Class DataBinder
    ''' <summary>
    ''' Configuration shared with the other editor parts; every method reads the controls in Fields
    ''' and the values in SpawnParameters through it.
    ''' </summary>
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

        ' Values are reset only while the screen is not yet initialised, so a later refresh keeps
        ' the typed code and the checkbox state.
        If Not _cfg.IsInitialised Then
          .DBUserID = Nothing
          .AccessCodeTextBox.Value = Nothing
          .IsTrustDeviceCheckBox.IsChecked = False
          ' TwoFactorTypeID is an Integer?, so when it is Nothing the comparison gives Nothing and
          ' the emailed-code text is chosen.
          If _cfg.SpawnParameters.TwoFactorTypeID = 2 Then
            .InformationLabel.Caption = "Enter the code your authenticator app shows."
          Else
            .InformationLabel.Caption = $"Enter the access code emailed to {_cfg.SpawnParameters.MaskedEmailAddress}."
          End If
        End If

        'screen refresh complete
        WFSV.IsSuppressEvents = False
        ' Cleared after the reset so that these changes made in code are not counted as user
        ' edits.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Returns the user name from the spawn parameters, or Nothing if none was set.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      Return _cfg.SpawnParameters.UserName
    End Function

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        ' Input made only of whitespace, such as three spaces, is refused here, as are Nothing and
        ' an empty string.
        If String.IsNullOrWhiteSpace(.AccessCodeTextBox.Value) Then errMessages.Add("Please enter the Access Code")

        ' The messages are joined with CR LF so that each one shows on its own line in a single
        ' box.
        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        Return errMessages.Count = 0
      End With
    End Function

    ''' <summary>
    ''' The Security web service checks the code; a refusal is shown and gives False.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' Trim would throw on Nothing, so this depends on Main_PreSave having passed first; an
        ' unset trust checkbox is sent as False.
        Dim result As SecurityHelper.VerifyLoginResult = SecurityHelper.VerifyLogin(
          _cfg.SpawnParameters.UserName,
          _cfg.SpawnParameters.Password,
          Main.SignIn.DeviceName,
          Main.SignIn.SecurityWebServiceURL,
          _cfg.SpawnParameters.TwoFactorTypeID,
          .AccessCodeTextBox.Value.Trim,
          .IsTrustDeviceCheckBox.IsChecked.GetValueOrDefault)
        If Not result.Success Then
          MessageBoxHelper.ShowOK(result.ErrorMessage)
          ' Clearing the box means the user must type a new code before Main_PreSave will pass
          ' again.
          .AccessCodeTextBox.Value = Nothing
          Return False
        End If
        ' DBUserID is stored only on success, so it keeps its earlier value after any refusal.
        .DBUserID = result.DBUserID
        IsDirty = False
        Return True
      End With
    End Function

  End Class
End Namespace
