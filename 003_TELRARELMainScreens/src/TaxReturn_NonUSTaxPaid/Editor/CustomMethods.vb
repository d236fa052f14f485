Imports TELRAREL.Common.Structures

Namespace TaxReturn_NonUSTaxPaid.Editor
  ''' <summary>
  ''' Save hook of the section editor: while the answer is Yes the dialog stays open after saving,
  ''' so that the records of the grid can be added; any other answer closes it.
  ''' </summary>
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
      With _cfg.Fields
        If .NonUSTaxYNAnswerIDComboBox.SelectedValue = 1 Then
          _cfg.IsCloseOnSave = False
        Else
          _cfg.IsCloseOnSave = True
        End If
      End With
      Return New CustomMethodSuccess()
    End Function

  End Class
End Namespace
