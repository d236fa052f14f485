Namespace My.Resources
	''' <summary>
	''' The two images NonMaskedTextBox shows on its password reveal button. The repository lacks
	''' them, so they are blank placeholders of the button's size.
	''' </summary>
	Friend Module PasswordImages
		Friend ReadOnly Property RevealPassword As Bitmap = New Bitmap(16, 16)
		Friend ReadOnly Property HidePassword As Bitmap = New Bitmap(16, 16)
	End Module
End Namespace
