Imports RalnoRo.WinForms.Settings

Namespace Config_EngagementLetter.Details
  ''' <summary>
  ''' Saves the texts through the Config_EngagementLetter silo and the terms email switch through
  ''' its own process, then shows the Config row again. A failed step stops the save and says why.
  ''' </summary>
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Dim saveResult = RENNONOR.DataLayer.Config_EngagementLetter.Save(_cfg.ConfigID, CStr(.EngagementLetterEmailIntroTextTextBox.Value), CStr(.EngagementLetterTermsInfoTextTextBox.Value), WFSV.CurrentUser.UserID)
        If Not saveResult.Success Then
          MessageBoxHelper.ShowOK(saveResult.ExtendedErrorMessage)
          Exit Sub
        End If
        Dim processResult = RENNONOR.DataLayer.Config_IsEngagementLetterTermsEmailRequired.Execute(.IsEngagementLetterTermsEmailRequiredCheckBox.IsChecked.GetValueOrDefault)
        If Not processResult.Success Then
          MessageBoxHelper.ShowOK(processResult.ExtendedErrorMessage)
          Exit Sub
        End If
      End With
      _cfg.Refresh()
    End Sub

  End Class
End Namespace
