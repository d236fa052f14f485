Imports System.Collections.Generic
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ErrorLog.Editor
''' <summary>
''' Turns the controls built by Fields into nested sections, columns, rows and cells; the only
''' control created here is the footer separator.
''' </summary>
Public Class View

	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Fields must already be built on the configuration before CreateScreen runs, since every cell
	''' reads its control from _cfg.Fields.
	''' </summary>
	Public Sub New(ByVal config As Configuration)

		_cfg = config

	End Sub

	''' <summary>
	''' The screen has two stacked sections: a fixed header and the content panel. Sections, columns
	''' and rows are reached by index, so each index must match the order of the Add calls.
	''' Inserting one shifts every later index.
	''' </summary>
	Public Function CreateScreen() As LayoutPanel

		' Screen level panels
		Dim viewSections As New List(Of ViewSection)
		' 88 fits the two 32-high title rows plus 10 padding top and bottom (32 + 32 + 20 = 84).
		viewSections.Add(
			New ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 88
			}
		)
		' The header column's 10 padding on each side is the 20 counted in the section height
		' above.
		viewSections(0).AddViewColumn(
			New ViewColumn With {
				.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)
			}
		)
		' Two 32-high rows stack the title over the subtitle.
		viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32
			}
		)
		' Title label fills the whole width of row 0.
		viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			}
		)
		viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32
			}
		)
		' Subtitle label fills row 1, so it sits below the title.
		viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			}
		)

		' The content section sets no height type or height, unlike the fixed 88 header.
		viewSections.Add(New ViewSection)
		viewSections(1).AddViewColumn(
			New ViewColumn With {
				.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
			}
		)
		' The row is built with its cell list in one initialiser; GetMainPanel runs here, so each
		' CreateScreen call builds a fresh main panel around the same Fields controls.
		viewSections(1).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = GetMainPanel(),
						.Padding = New Padding(5, 0, 5, 0)
					}
				}
			}
		)

		' The outer panel carries SCREEN_PANEL as its Id, the content column CONTENT_PANEL and the
		' header column HEADER_PANEL.
		Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

	End Function

	''' <summary>
	''' Field rows, then a footer holding the separator and the cancel button.
	''' </summary>
	Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

		' Content level panels
		Dim viewSections As New List(Of ViewSection)
		' 436 is the six field rows plus the column's top and bottom padding. Keep it in step
		' when a row height changes.
		viewSections.Add(
			New ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 436
			}
		)
		' The column is 750 wide with 10 padding on each side; each field row puts a 150-wide
		' label cell first and a percent-width text box cell after it.
		viewSections(0).AddViewColumn(
			New ViewColumn With {
				.WidthSizeType = SizeType.Absolute,
				.Width = 750,
				.Padding = New Padding(10, 10, 10, 10)
			}
		)
		' All four single-line rows are 29 high; the 6 bottom padding on both cells leaves 23, the
		' text box height set in Fields.
		viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.ErrorTypeNameTextBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 150,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.ErrorTypeNameTextBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			}
		)
		' Row index 1 here must match the second AddViewRow above; the same holds for rows 2 to 5
		' below.
		viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.AddedDateTimeTextBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 150,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.AddedDateTimeTextBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.UserNameTextBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 150,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.UserNameTextBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.ScreenNameTextBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 150,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.ScreenNameTextBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		' The parameter and notes rows are higher so that longer text has room.
		viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 100
			}
		)
		' Row 4 is 100 high, and its text box is multi-line.
		viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.ErrorTextTextBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 150,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.ErrorTextTextBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		' With this 200 row the section sum is complete: 4 × 29 + 100 + 200 = 416, plus 10 top and
		' 10 bottom padding gives 436.
		viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 200
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.StackTraceTextBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 150,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)
		viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.StackTraceTextBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			}
		)

		' 55 = 5 separator row + 40 button row + 10 bottom padding.
		viewSections.Add(
			New ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 55
			}
		)
		' Its 10 bottom padding is part of the 55 footer height.
		viewSections(1).AddViewColumn(
			New ViewColumn With {
				.Padding = New Padding(5, 0, 5, 10)
			}
		)
		viewSections(1).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 5
			}
		)
		' The separator is created here rather than in Fields, so nothing else holds a reference
		' to it.
		viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New ViewCell With {
				.Control = New RalnoRo.WinForms.Controls.Separators.Separator
			}
		)
		viewSections(1).ViewColumns(0).AddViewRow(
			New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 40
			}
		)
		' This empty cell takes the first slot, leaving the cancel button as the row's second
		' cell.
		viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New ViewCell
		)
		' The 10 top padding leaves 30 of the 40-high row, enough for the 29-high button.
		viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New ViewCell With {
				.Control = _cfg.Fields.MainCancelButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 100,
				.Padding = New Padding(0, 10, 0, 0)
			}
		)

		' The result becomes the only cell of the content section's single row in CreateScreen.
		Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections)

	End Function

End Class
End Namespace
