' Builds the editor screen as nested sections, columns, rows and cells whose controls, apart from
' a separator, come from the configuration's Fields. CreateScreen stacks a fixed-height header
' holding title and subtitle labels over a content section whose one cell holds the panel from
' GetMainPanel. That panel stacks three fixed-height bands: the combo box and its label, the add
' button over the grid, and a separator over Cancel and Save. Children are reached by list index
' just after being added, so the order of Add calls decides what each index means.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Main.Screens.TaxReturn_CapitalGainProperty.Editor

Namespace TaxReturn_CapitalGainProperty.Editor
	Public Class View
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			Me._cfg = config
		End Sub

		''' <summary>
		''' Each call builds a new section tree, with a fresh inner panel, but places the same
		''' control instances taken from _cfg.Fields.
		''' </summary>
		Public Function CreateScreen() As LayoutPanel
			Dim sections As New List(Of ViewSection)()
			sections.Add(
			  New ViewSection() With {.HeightSizeType = SizeType.Absolute,
									  .Height = 88
									 }
					)
			' The header column uses the application colours and 10 pixels of padding on every
			' side, so its two 32-pixel rows plus 20 pixels of padding use 84 of the section's 88
			' pixels.
			sections(0).AddViewColumn(New ViewColumn() With {
									  .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
									  .BackColor = MAINFORMSV.ApplicationColor,
									  .ForeColor = MAINFORMSV.ForeColor,
									  .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			   New ViewCell() With {
									.Control = Me._cfg.Fields.HeaderPanelTitleLabel,
									.WidthSizeType = SizeType.Percent,
									.Width = 100})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			   New ViewCell() With {
									.Control = Me._cfg.Fields.HeaderPanelSubTitleLabel,
									.WidthSizeType = SizeType.Percent,
									.Width = 100})
			' Added second, so it is sections(1); unlike the header, no size type or height is
			' set, leaving it at the ViewSection defaults.
			sections.Add(New ViewSection())
			sections(1).AddViewColumn(
				New ViewColumn() With
				{
				.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
				}
			)
			sections(1).ViewColumns(0).AddViewRow(
					New ViewRow() With
					{
						.ViewCells = New List(Of ViewCell) From
						{
							New ViewCell() With
							{
							.Control = GetMainPanel(),
							.Padding = New Padding(5, 0, 5, 0)
							}
						}
					}
			)

			Return New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

		End Function

		Private Function GetMainPanel() As Panel

			Dim sections As New List(Of ViewSection)

			' The three band heights, 49, 299 and 55, add up to 403 pixels, each matching its rows
			' plus vertical padding as traced below.
			sections.Add(
			  New ViewSection() With {.HeightSizeType = SizeType.Absolute,
										.Height = 49
									 }
					)

			sections.Add(
				New ViewSection() With {.HeightSizeType = SizeType.Absolute,
										.Height = 299
									   }
					  )
			' The 260-pixel column and the 1240-pixel one added below together make the 1500
			' pixels of band 1's column; a 29-pixel row plus 10 pixels of padding top and bottom
			' gives 49.
			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
															 .Width = 260,
															 .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' The label is fixed at 160 pixels; the combo box after it is percent-sized and takes
			' the width left in the column.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			   New ViewCell() With {
									.Control = Me._cfg.Fields.CapitalGainPropertyYNAnswerIDComboBox_Label,
									.WidthSizeType = SizeType.Absolute,
									.Width = 160,
									.Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			   New ViewCell() With {
									.Control = Me._cfg.Fields.CapitalGainPropertyYNAnswerIDComboBox,
									.WidthSizeType = SizeType.Percent,
									.Width = 100,
									.Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
															 .Width = 1240,
															 .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
			' This column holds only an empty cell, so it reserves space without a control.
			sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
			   New ViewCell() With {
									.WidthSizeType = SizeType.Percent,
									.Width = 100})

			' A 29-pixel button row and a 250-pixel grid row plus 20 pixels of padding make this
			' band's 299 pixels.
			sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
															 .Width = 1500,
															 .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
			sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
			   New ViewCell() With {
									.Control = Me._cfg.Fields.Main_AddTaxCapitalGainPropertyButton,
									.WidthSizeType = SizeType.Absolute,
									.Width = 191,
									.Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
			' An empty percent-sized cell beside the 191-pixel button takes up the rest of the
			' row.
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
			   New ViewCell() With {
									.WidthSizeType = SizeType.Percent,
									.Width = 100})
			sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 250})
			sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
			   New ViewCell() With {
									.Control = Me._cfg.Fields.Grid,
									.WidthSizeType = SizeType.Percent,
									.Width = 100,
									.Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

			' This is sections(2) only because it is added after both earlier bands; its 5- and
			' 40-pixel rows plus 10 pixels of bottom padding give 55.
			sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute,
												  .Height = 55
												 }
				 )
			sections(2).AddViewColumn(New _
		   ViewColumn() With {.Padding = New System.Windows.Forms.Padding(5, 0, 5, 10)})
			sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
			sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()})
			sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
			' An empty leading cell; Cancel then Save follow it, each fixed at 100 pixels, with a
			' 10-pixel gap to Cancel's right.
			sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
			sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(
			   New ViewCell() With {
									.Control = Me._cfg.Fields.MainCancelButton,
									.WidthSizeType = SizeType.Absolute,
									.Width = 100,
									.Padding = New Padding(0, 10, 10, 0)})

			sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(
				New ViewCell() With {.Control = Me._cfg.Fields.MainSaveButton,
										.WidthSizeType = SizeType.Absolute,
										.Width = 100,
										.Padding = New Padding(0, 10, 0, 0)
									   })

			Return New Panel(sections, Nothing, Nothing)
		End Function


	End Class
End Namespace
