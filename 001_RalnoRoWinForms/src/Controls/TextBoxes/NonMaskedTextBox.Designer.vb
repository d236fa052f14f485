Namespace Controls.TextBoxes
	Partial Public Class NonMaskedTextBox
		Inherits BaseTextBox

		Friend WithEvents TelerikEditBox As Telerik.WinControls.UI.RadTextBox

#Region " Windows Form Designer generated code "
		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		Private Sub InitializeComponent()
			Me.TelerikEditBox = New Telerik.WinControls.UI.RadTextBox()
			CType(Me.TelerikEditBox, System.ComponentModel.ISupportInitialize).BeginInit()
			'
			'TelerikEditBox
			'
			Me.TelerikEditBox.Dock = System.Windows.Forms.DockStyle.Fill
			Me.TelerikEditBox.Location = New System.Drawing.Point(0, 0)
			Me.TelerikEditBox.Multiline = False
			Me.TelerikEditBox.Name = "_maskedEditBox"
			Me.TelerikEditBox.Padding = New System.Windows.Forms.Padding(3)
			Me.TelerikEditBox.RootElement.Padding = New System.Windows.Forms.Padding(3)
			Me.TelerikEditBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
			Me.TelerikEditBox.MinimumSize = New System.Drawing.Size(10, 23)
			Me.TelerikEditBox.Size = New System.Drawing.Size(185, 23)
			Me.TelerikEditBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
			'
			'NonMaskedTextBox
			'
			Me.MinimumSize = New System.Drawing.Size(10, 23)
			Me.SuspendLayout()
			Me.Controls.Add(Me.TelerikEditBox)
			CType(Me.TelerikEditBox, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)
			Me.PerformLayout()

		End Sub
#End Region

	End Class

End Namespace
