Imports RalnoRo.WinForms.Base

Namespace Fragment.Editor
	Public Class Controller

		''' <summary>
		''' Must run after Fields and BusinessLogic exist, since the handler comes from both.
		''' </summary>
		Public Sub New(config As Configuration)
			With config
				' Apply all UI Event sinks here
				AddHandler config.Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
			End With
		End Sub

	End Class
End Namespace
