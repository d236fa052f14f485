Namespace Controls.ReportViewers
	''' <summary>
	''' Shows a report in a layout cell: its pages as images, one under the other, below a bar that
	''' opens the report as PDF or in Excel, or prints it. The pages are rendered when the viewer is
	''' first shown. Control is what the layout adds to the cell.
	''' </summary>
	Public Class ReportViewer
		Private ReadOnly _helper As Global.RalnoRo.Reporting.Helpers.ReportHelper
		Private ReadOnly _container As New System.Windows.Forms.Panel With {.Dock = DockStyle.Fill, .Margin = New Padding(0)}
		Private ReadOnly _bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .WrapContents = False, .Padding = New Padding(3)}
		Private ReadOnly _pages As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .BackColor = SystemColors.ControlDark}
		Private ReadOnly _message As New System.Windows.Forms.Label With {.AutoSize = True, .Margin = New Padding(6, 8, 3, 3), .ForeColor = Color.DarkRed}
		Private _isRendered As Boolean

		Public ReadOnly Property Control As Control
			Get
				Return _container
			End Get
		End Property

		Public Sub New(helper As Global.RalnoRo.Reporting.Helpers.ReportHelper)
			_helper = helper
			AddButton("Open as &PDF", Function() _helper.OpenAsPDF())
			AddButton("Open in &Excel", Function() _helper.OpenAsExcel())
			AddButton("P&rint...", AddressOf Print)
			_bar.Controls.Add(_message)
			_container.Controls.Add(_pages)
			_container.Controls.Add(_bar)
			AddHandler _container.VisibleChanged, AddressOf Container_VisibleChanged
		End Sub

		Private Sub Container_VisibleChanged(sender As Object, e As EventArgs)
			If _isRendered OrElse Not _container.Visible OrElse _container.Parent Is Nothing Then Return
			_isRendered = True
			Try
				For Each page In _helper.RenderAsImages()
					_pages.Controls.Add(New PictureBox With {.Image = page, .SizeMode = PictureBoxSizeMode.AutoSize, .Margin = New Padding(8)})
				Next
			Catch ex As Exception
				_message.Text = ex.Message
			End Try
		End Sub

		Private Sub AddButton(caption As String, action As Func(Of Boolean))
			Dim button As New System.Windows.Forms.Button With {.Text = caption, .AutoSize = True, .Height = 23}
			AddHandler button.Click,
				Sub(s, e)
					_message.Text = ""
					Try
						If Not action() Then _message.Text = _helper.ErrorMessage
					Catch ex As Exception
						_message.Text = ex.Message
					End Try
				End Sub
			_bar.Controls.Add(button)
		End Sub

		Private Function Print() As Boolean
			Using dialog As New PrintDialog With {.UseEXDialog = True}
				If dialog.ShowDialog() <> DialogResult.OK Then Return True
				_helper.Print(dialog.PrinterSettings)
			End Using
			Return True
		End Function

	End Class
End Namespace
