Imports RalnoRo.WinForms.Settings

Namespace DBUser_Options.Editor
  ''' <summary>
  ''' Saves the options into this session's WFSV values, which every screen reads, and closes.
  ''' </summary>
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg
        WFSV.IsAutoCollapseFilterPanel = .Fields.IsAutoCollapseFilterPanelCheckBox.IsChecked.GetValueOrDefault
        WFSV.LogUserActivity($"User options saved: auto-collapse filter panel {WFSV.IsAutoCollapseFilterPanel}")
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
