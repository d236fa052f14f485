' Decides before each save whether the editor closes afterwards. It stays open when the combo
' box's selected value equals 1 and closes otherwise, and it always reports success.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Structures

Namespace TaxReturn_NonUSDividend.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

	Private ReadOnly _cfg As Configuration

	Friend Sub New(config As Configuration)

		_cfg = config

	End Sub

	Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

		If _cfg.Fields.NonUSDividendYNAnswerIDComboBox.SelectedValue = 1 Then
			_cfg.IsCloseOnSave = False
		Else
			_cfg.IsCloseOnSave = True
		End If

		Return New CustomMethodSuccess()

	End Function

End Class
End Namespace
