Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Namespace Login_TwoFactor.Editor
  ''' <summary>
  ''' Offers the two ways an access code can come and asks the Security web service to send it.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set True by the combo box handler. Cleared at the end of RefreshControls and after a
    ''' successful Main_Save.
    ''' </summary>
    Property IsDirty As Boolean = False

    ''' <summary>
    ''' Column names of the table behind the combo box: the first is its value member and the second
    ''' its display text.
    ''' </summary>
    Public Const TWOFACTORTYPEID As String = "TWOFACTORTYPEID"
    Public Const TWOFACTORTYPENAME As String = "TWOFACTORTYPENAME"

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        'suppress events during update
        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
          ' Copied into Fields so that Main_Save can pass it to the Security web service.
          .DBUserID = _cfg.SpawnParameters.DBUserID
          ' 1 and 2 are the two-factor types SecurityHelper.ValidateTwoFactorAccessCode knows.
          Dim twoFactorTypes As New DataTable
          twoFactorTypes.Columns.Add(TWOFACTORTYPEID, GetType(Integer))
          twoFactorTypes.Columns.Add(TWOFACTORTYPENAME, GetType(String))
          ' With a masked address, the first entry reads "Email to" followed by that address. A
          ' missing or empty address gives plain "Email".
          twoFactorTypes.Rows.Add(1, If(String.IsNullOrEmpty(_cfg.SpawnParameters.MaskedEmailAddress), "Email", $"Email to {_cfg.SpawnParameters.MaskedEmailAddress}"))
          twoFactorTypes.Rows.Add(2, "Authenticator App")
          .TwoFactorTypeIDComboBox.Initialize(twoFactorTypes, TWOFACTORTYPEID, TWOFACTORTYPENAME)
          ' Falls back to 1, the email way, when no default type was passed in.
          .TwoFactorTypeIDComboBox.SelectedValue = If(_cfg.SpawnParameters.TwoFactorTypeID, 1)
          .TwoFactorTypeID = .TwoFactorTypeIDComboBox.SelectedValue
        End If
        .InformationLabel.Caption = GetInformation()

        'screen refresh complete
        WFSV.IsSuppressEvents = False
        ' Cleared last so that setting the initial selection above does not leave the screen
        ' marked as changed.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function GetScreenSubTitle() As String
      Return RENNONOR.AppDisplayName
    End Function

    Public Function GetInformation() As String
      ' Any other value, including no selection at all, gives the email text. A Nothing compared
      ' with 2 is not True.
      If _cfg.Fields.TwoFactorTypeIDComboBox.SelectedValue = 2 Then
        Return "Enter the code your authenticator app shows on the next screen."
      End If
      Return "An access code will be emailed to you; enter it on the next screen."
    End Function

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        ' An empty selection is the only case rejected. Any messages are joined with CR LF and
        ' shown in one box, and False stops the save.
        If Not .TwoFactorTypeIDComboBox.SelectedValue.HasValue Then errMessages.Add("Please choose how to receive your Access Code")

        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        Return errMessages.Count = 0
      End With
    End Function

    ''' <summary>
    ''' Has the emailed code sent, or, for an authenticator app not yet set up, its setup email.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim result As TELRAREL.Common.Structures.JobHelperResult = Nothing
        ' The value is read again from the combo box, so Fields.TwoFactorTypeID holds the way
        ' chosen when Next was pressed.
        .TwoFactorTypeID = .TwoFactorTypeIDComboBox.SelectedValue
        If .TwoFactorTypeID = 1 Then
          result = SecurityHelper.TwoFactorAccessCodeRequest(.DBUserID, Main.SignIn.SecurityWebServiceURL)
        ElseIf Not _cfg.SpawnParameters.IsTwoFactorAuthenticatorEmailSent Then
          If MessageBoxHelper.ShowYesNo("Your authenticator app has not been set up yet. Send the setup email now?") = DialogResult.Yes Then
            result = SecurityHelper.TwoFactorAuthenticatorRequest(.DBUserID, Main.SignIn.SecurityWebServiceURL)
          End If
        End If
        ' Only a critical error keeps the dialog open. When nothing was requested (way 2 with the
        ' email already sent, or No answered), result stays Nothing and Main_Save still returns
        ' True.
        If result IsNot Nothing AndAlso result.IsCriticalError Then
          MessageBoxHelper.ShowOK(result.CriticalErrorMessage)
          Return False
        End If
        IsDirty = False
        Return True
      End With
    End Function

  End Class
End Namespace
