' Builds the property income editor's layout as nested sections, columns, rows and cells, filled
' with controls taken from the Configuration's Fields. CreateScreen puts an 88-high header
' section, holding title and subtitle rows of 32 each, above a content section that holds the
' panel built by GetMainPanel. It then wraps both sections in a LayoutPanel tagged as the screen
' panel. GetMainPanel places the yes/no question, the add button above the grid, and a footer with
' a separator and the Cancel and Save buttons.
Imports RalnoRo.WinForms

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Forms


Namespace TaxReturn_PropertyIncome.Editor

	Public Class View

		''' <summary>
		''' The view only positions controls owned by the Configuration; the footer Separator is the
		''' only control it creates.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Function CreateScreen() As LayoutPanel

			' Sections, columns and rows are reached by index in the order they were added, so
			' inserting one earlier would shift every later index used below.
			Dim newScreenPanel As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
			}

			newScreenPanel(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

			newScreenPanel(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			newScreenPanel(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

			newScreenPanel(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			newScreenPanel(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

			' The content section gets no height type or height, so its sizing is left to the
			' ViewSection defaults.
			newScreenPanel.Add(New ViewSection())
			newScreenPanel(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
			newScreenPanel(1).ViewColumns(0).AddViewRow(New ViewRow() With {
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
				}
			})

			Dim screenPanel As New LayoutPanel(newScreenPanel) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

			Return screenPanel

		End Function

		Private Function GetMainPanel() As Panel

			' The fixed heights match their contents plus padding: 29 for the question row plus 10
			' top and 10 bottom gives 49. The 29 button row plus the 250 grid row plus 20 gives
			' 299.
			Dim pnlsDetails As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49},
				New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 299}
			}

			pnlsDetails(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(10, 10, 10, 10)})
			pnlsDetails(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			pnlsDetails(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PropertyIncomeYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
			pnlsDetails(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PropertyIncomeYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' This 1280-wide column holds only an empty cell and no control.
			pnlsDetails(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 1280, .Padding = New Padding(10, 10, 10, 10)})
			pnlsDetails(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			pnlsDetails(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

			pnlsDetails(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 1500, .Padding = New Padding(10, 10, 10, 10)})
			pnlsDetails(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			pnlsDetails(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_AddTaxPropertyButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
			pnlsDetails(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

			pnlsDetails(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 250})
			pnlsDetails(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' The footer is added after the list is built, so it is index 2. Its 55 height is the
			' 5-high separator row plus the 40-high button row plus 10 bottom padding.
			pnlsDetails.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
			pnlsDetails(2).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
			pnlsDetails(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
			pnlsDetails(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator})

			pnlsDetails(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
			' The leading cell carries no control, so Cancel and Save are the last two cells, each
			' 100 wide.
			pnlsDetails(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
			pnlsDetails(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
			pnlsDetails(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

			Dim mainPanel As New Panel(pnlsDetails)

			Return mainPanel

		End Function

	End Class

End Namespace
