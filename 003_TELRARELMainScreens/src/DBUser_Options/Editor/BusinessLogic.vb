Imports RalnoRo.WinForms.Settings

Namespace DBUser_Options.Editor
  ''' <summary>
  ''' Saves the change log option through the DBUser_Options silo and the others into this session's
  ''' WFSV values, which every screen reads, and closes. A failed save leaves the screen open.
  ''' </summary>
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg
        Dim hasChangeLog As Boolean = .Fields.HasChangeLogCheckBox.IsChecked.GetValueOrDefault
        Dim saveResult = RENNONOR.DataLayer.DBUser_Options.Save(WFSV.CurrentUser.UserID, hasChangeLog, WFSV.CurrentUser.UserID)
        If Not saveResult.Success Then
          MessageBoxHelper.ShowOK(saveResult.ExtendedErrorMessage)
          Exit Sub
        End If
        RENNONOR.HasChangeLog = hasChangeLog
        WFSV.IsAutoCollapseFilterPanel = .Fields.IsAutoCollapseFilterPanelCheckBox.IsChecked.GetValueOrDefault
        .DialogForm.DialogResult = DialogResult.OK
        .DialogForm.Close()
      End With
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg
        .DialogForm.DialogResult = DialogResult.Cancel
        .DialogForm.Close()
      End With
    End Sub

  End Class
End Namespace
