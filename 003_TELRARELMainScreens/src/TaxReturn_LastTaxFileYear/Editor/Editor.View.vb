' Builds the editor screen's layout out of sections, columns, rows and cells, and fills the cells
' with controls taken from the configuration's Fields. CreateScreen stacks an 88-pixel header,
' holding the title and subtitle, above a content section. The content section's only cell holds
' the form panel that GetMainPanel builds. That panel puts three label-and-input rows above a
' bottom toolbar with a separator and the cancel and save buttons.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout

Namespace TaxReturn_LastTaxFileYear.Editor
	Public Class View
		''' <summary>
		''' Source of every control placed on the screen. It is read again each time CreateScreen
		''' runs.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Function CreateScreen() As Panels.LayoutPanel
			' Sections, columns and rows are reached by position right after they are added, so
			' inserting one earlier shifts every index that follows.
			Dim el As New List(Of ViewSection)
			el.Add(New ViewSection With {
				.HeightSizeType = SizeType.Absolute, .Height = 88
				}
			)

			el(0).AddViewColumn(New ViewColumn With {
				.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)
			})
			' Two 32-pixel rows fit the 88-pixel header: 88 minus 10 top and 10 bottom padding
			' leaves 68, which is 4 more than the 64 the rows use.
			el(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			el(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			el(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			el(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

			' Unlike the header, this section sets no height, so only the header's height is fixed
			' here.
			el.Add(New ViewSection)
			el(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
			el(1).ViewColumns(0).AddViewRow(New ViewRow() With {
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
				}
			})

			' Sections are passed in list order, with the header first and the content second.
			Dim vp As New Panels.LayoutPanel(el)
			vp.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL

			Return vp
		End Function

		Private Function GetMainPanel() As Panels.Panel
			Dim el As New List(Of ViewSection)
			' 223 equals the three row heights (29 + 29 + 145 = 203) plus the column's 10 top and
			' 10 bottom padding.
			el.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 223})

			el(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
			el(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Each row pairs a 180-pixel label with its input, which is sized at 100 percent.
			el(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastTaxFileYearTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
			el(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastTaxFileYearTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			el(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			el(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TaxFileByIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
			el(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TaxFileByIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' This row is 145 pixels tall, against 29 for the others, so the text box gets more
			' height than the combo boxes.
			el(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})
			el(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastTaxFileYearTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
			el(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastTaxFileYearTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			'BOTTOM TOOLBAR
			el.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
			' The toolbar's 55 pixels are the 5-pixel separator row, the 40-pixel button row and
			' the 10 pixels of bottom padding.
			el(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
			el(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
			el(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

			el(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
			' This cell has no control and comes before the two 100-pixel buttons in the row.
			el(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
			' The 10-pixel right padding puts a gap between the cancel and save buttons.
			el(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
			el(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

			Dim p As New Panels.Panel(el)
			Return p
		End Function

	End Class
End Namespace
