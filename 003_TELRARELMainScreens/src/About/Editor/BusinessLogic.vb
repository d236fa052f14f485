Namespace About.Editor
  ''' <summary>
  ''' The About box only shows values, so its one action closes it.
  ''' </summary>
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg
        .DialogForm.DialogResult = DialogResult.Cancel
        .DialogForm.Close()
      End With
    End Sub

  End Class
End Namespace
