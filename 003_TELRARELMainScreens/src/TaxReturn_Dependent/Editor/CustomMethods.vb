' Before the dependent editor saves, sets whether it closes afterward, based on the dependent
' yes/no combo box answer held in the shared configuration.
Namespace TaxReturn_Dependent.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub


        Friend Function Main_PreSave(sender As Object, e As EventArgs) As TELRAREL.Common.Structures.ICustomMethodResult
            ' A selected value of 1 keeps the editor open after saving; any other value closes it.
            If _cfg.Fields.DependentYNAnswerIDComboBox.SelectedValue = 1 Then
                _cfg.IsCloseOnSave = False
            Else
                _cfg.IsCloseOnSave = True
            End If
            ' Success is always returned, so this check never blocks the save.
            Return New TELRAREL.Common.Structures.CustomMethodSuccess()
        End Function

    End Class
End Namespace
