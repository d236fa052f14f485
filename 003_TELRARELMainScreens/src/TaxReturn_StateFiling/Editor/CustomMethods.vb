' Custom hook run before the editor's save; it chooses whether the screen closes or stays open
' after a successful save.
Imports TELRAREL.Common.Structures

Namespace TaxReturn_StateFiling.Editor

  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Constructor "
    Private ReadOnly _cfg As Configuration
    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub
#End Region

#Region "Screen Methods"

    Friend Function Main_PreSave(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
      ' A selected value of 1 keeps the screen open after saving; any other value closes it.
      If _cfg.Fields.StateFilingYNAnswerIDComboBox.SelectedValue = 1 Then
        _cfg.IsCloseOnSave = False
      Else
        _cfg.IsCloseOnSave = True
      End If
      Return New CustomMethodSuccess
    End Function

#End Region

  End Class
End Namespace
