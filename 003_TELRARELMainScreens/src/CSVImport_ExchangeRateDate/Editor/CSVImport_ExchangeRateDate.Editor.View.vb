' Lays out an editor screen as a tree of sections, columns, rows and cells, where each cell holds
' one control. CreateScreen builds a fixed-height header section with title and subtitle labels,
' then a content section whose single cell is filled by calling GetMainPanel. GetMainPanel lays
' out the source combo box and its label, a separator, the progress text box, and a bottom row
' with the Cancel and Save buttons. Both methods only read controls from the shared Configuration,
' so those controls must exist before CreateScreen is called.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants

Namespace CSVImport_ExchangeRateDate.Editor
	Public Class View
		''' <summary>
		''' Configuration passed to the constructor, supplying the labels, combo box, text box and
		''' buttons placed on the screen.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Function CreateScreen() As LayoutPanel
			Dim screenViewSections As New List(Of ViewSection)

			' The header height of 88 fits the column padding and its two rows: 10 top + 32 + 32 +
			' 10 bottom = 84, leaving 4 pixels spare.
			screenViewSections.Add(New ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 88
			       })
			screenViewSections(0).AddViewColumn(New ViewColumn() With {
				.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = TELRAREL.Main.MAINFORMSV.ApplicationColor,
				.ForeColor = TELRAREL.Main.MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)
			})
			' Rows are reached by position, so ViewRows(0) and ViewRows(1) depend on the order of
			' the AddViewRow calls, and inserting a row ahead of these shifts every later index.
			screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32
			            })
			screenViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			                                                               })
			screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow WIth {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32
			            })
			screenViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			                                                               })

			' Unlike the header, the content section is given no height settings.
			screenViewSections.Add(New ViewSection)
			screenViewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
			screenViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = GetMainPanel(),
						.Padding = New Padding(5, 0, 5, 0)
					}
				}
			})

			Dim screenPanel As New LayoutPanel(screenViewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
			Return screenPanel
		End Function

		''' <summary>
		''' Builds the panel that CreateScreen places in the content cell: an upper section holding
		''' the input controls in a 300-pixel column, and a lower section holding a separator line
		''' and the button row.
		''' </summary>
		Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
			Dim screenViewSections As New List(Of ViewSection)

			' Height 136 matches the column exactly: 10 padding + four rows of 29 + 10 padding =
			' 136. Inside the 300-wide column, the 10-pixel side padding leaves 280 for the cells,
			' so the label's fixed 150 takes about half of that while the 100 percent cells fill
			' it.
			screenViewSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 136})
			screenViewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})
			screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			screenViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExchangeRateSourceIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			screenViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExchangeRateSourceIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			screenViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			screenViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ImportProgressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' Height 55 is the 10-pixel bottom padding plus the two rows of 5 and 40.
			screenViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
			screenViewSections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
			screenViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
			screenViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
			screenViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
			' An empty cell with no control comes first, so the Cancel and Save buttons are the
			' second and third cells of the row.
			screenViewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
			' The 10-pixel right padding on Cancel separates it from Save, and both buttons get 10
			' on top within the 40-high row.
			screenViewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
			screenViewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

			Return New RalnoRo.WinForms.Layout.Panels.Panel(screenViewSections)
		End Function

	End Class
End Namespace
