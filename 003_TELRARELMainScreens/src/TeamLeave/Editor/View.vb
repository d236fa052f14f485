' Builds the Windows Forms layout of an editor screen for team leave records: a coloured header
' band with a title and subtitle, and a content area that holds a form of labelled inputs above a
' row of buttons. All labels, inputs and buttons come from the configuration's Fields, so this
' class only arranges them. CreateScreen calls GetMainPanel and places its panel as the single
' cell of the content section. Every level (sections, columns, rows, cells) is reached by position
' right after it is added, so the order of the Add calls decides which index each element gets.
Imports RalnoRo.WinForms.Layout.Views
Imports Padding = System.Windows.Forms.Padding
Imports Panel = RalnoRo.WinForms.Layout.Panels.Panel
Imports LayoutPanel = RalnoRo.WinForms.Layout.Panels.LayoutPanel
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms

Namespace TeamLeave.Editor
Public Class View
	''' <summary>
	''' Source of the controls placed on screen; only the separator and the empty filler cell are
	''' created here.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' No check is made here, so a Nothing configuration fails only later, when the layout methods
	''' read its Fields.
	''' </summary>
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Creates parent screen that shows the editor screen that wraps the header and content panels.
	''' </summary>
	Public Function CreateScreen() As LayoutPanel
		' Section 0 becomes the header and section 1 the content; the later sections(0) and
		' sections(1) lookups depend on this add order.
		Dim sections As New List(Of ViewSection)

		'HEADER PANEL------------------------------------------------------------------------------------------
		sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

		'header column
		sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

		'header title
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
		' ViewRows(0) is the row added just above. The two 32-pixel rows plus 10 pixels of top and
		' bottom padding come to 84, which fits inside the 88-pixel header section.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

		'header subtitle
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
		' Index 1 only matches the subtitle row because exactly one row was added before it.
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		'------------------------------------------------------------------------------------------------------

		'CONTENT PANEL-----------------------------------------------------------------------------------------
		sections.Add(New ViewSection)

		'content column
		sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

		'content
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
			New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
		'------------------------------------------------------------------------------------------------------

		Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
	End Function

	''' <summary>
	''' Builds the form as a plain Panel, not a LayoutPanel, because it is placed inside a cell of
	''' the screen. Section 0 holds eight label and input rows and section 1 holds the separator and
	''' the buttons.
	''' </summary>
	Private Function GetMainPanel() As Panel
		Dim sections As New List(Of ViewSection)

		'E M P L O Y E E  P A N E L------------------------------------------------------------------------------------------
		sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 252})
		' Each row pairs a fixed 120-pixel label cell with a 100-percent cell, so the input takes
		' the width the label leaves. With 10 pixels of padding on each side, that is 430 pixels
		' of usable width, leaving 310 for the input.
		sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})

		'Team Member UID - combobox
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' The 6-pixel bottom padding sits inside the 29-pixel row and keeps a gap between stacked
		' inputs. Eight rows of 29 plus 20 pixels of column padding equal 232 + 20 = 252, which
		' fills the section exactly.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamMemberUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamMemberUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'Year - combobox
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' Each ViewRows index must equal the number of rows added before it; inserting a row means
		' renumbering every later index.
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LeaveYearComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LeaveYearComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'LeaveType - combobox
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LeaveTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LeaveTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'TeamHoliday - combobox
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamHolidayIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamHolidayIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'FromDateDatePicker - datetime
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FromDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
		' The from and to date pickers are placed independently, and nothing in this layout
		' relates their values.
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FromDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'ToDateDatePicker - datetime
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ToDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ToDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'NoOfHoursTextBox - number
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NoOfHoursTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NoOfHoursTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'RequestDateDatePicker - datetime
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RequestDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
		' Index 7 is the eighth and last row. Adding another row needs the 252-pixel section
		' height raised by 29, or the rows will no longer fit.
		sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RequestDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'END PANEL---------------------------------------------------
		sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
		'dialog buttons
		sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

		' A 5-pixel row holding only a separator line that divides the form from the buttons. The
		' 5 + 40 row heights plus the 10-pixel bottom padding total the 55-pixel section.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})

		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
		' The filler cell has no control and no width, so it absorbs the spare width and pushes
		' the three fixed buttons to the right.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell) 'filler
		' The buttons read left to right as delete, cancel, save, each 100 pixels wide. The
		' 10-pixel top padding lowers them within the 40-pixel row.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
		' Save has no right padding, so it sits flush with the column's right edge, while the
		' others keep a 10-pixel gap after them.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
		'--------------------------------------------------------------------------------------------------------------------

		Return New Panel(sections)
	End Function

End Class
End Namespace
