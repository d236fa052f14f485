' Builds the layout of a details screen for legacy projects out of nested sections, columns, rows
' and cells, placing controls that the Configuration already holds in its Fields. CreateScreen
' assembles a fixed-height header and a content section whose one cell hosts the tab dock. While
' doing so it builds the Main tab's scrollable panel through GetMainPanel and adds it to that
' dock. Initialise selects the tab named Main, which in this class only CreateScreen adds, so it
' belongs after CreateScreen. No controls are created here; they are only positioned and sized.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace LegacyProject.Details
  ''' <summary>
  ''' Each method reads controls from the shared configuration, so all layouts this view produces
  ''' place the same control instances rather than copies. Calling CreateScreen twice would hand
  ''' those instances to a second layout as well.
  ''' </summary>
  Public Class View


    ''' <summary>
    ''' Set once in the constructor and never replaced, so every layout and the tab selection work
    ''' against the Fields and Tabs of this one configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' No check is made on config; a Nothing value is only noticed when Initialise or CreateScreen
    ''' first dereferences _cfg.Fields.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#Region "Interface Methods"

    ''' <summary>
    ''' Only selects a tab and builds nothing, so the Main tab must already have been added to the
    ''' dock by CreateScreen for this to find it.
    ''' </summary>
    Public Sub Initialise()
      ' The string "Main" has to match the name passed to AddTabToTabDock in CreateScreen exactly;
      ' renaming the tab in one place and not the other breaks the selection.
      _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

#End Region

#Region "Screen Methods"

    ''' <summary>
    ''' Returns a new LayoutPanel tagged with the SCREEN_PANEL id. Section 0 is the coloured header
    ''' and section 1 is the content area. Sections, columns and rows are read back by position
    ''' (mainSections(0), ViewColumns(0), ViewRows(2)), so their indices depend entirely on the
    ''' order of the Add calls. Inserting a row or column means renumbering every later index, or
    ''' controls land in the wrong row.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

      ' Height of the header's button row. GetMainPanel declares its own RowHeight of the same
      ' value, so changing this one does not resize the form rows.
      Const RowHeight As Integer = 29
      ' The title and subtitle rows use this taller height, and the button row uses RowHeight.
      Const HeaderRowHeight As Integer = 32

      ' A local list that only becomes part of the screen when it is passed to the LayoutPanel
      ' constructor at the end. It is separate from the list built in GetMainPanel.
      Dim mainSections As New List(Of ViewSection)

      ' The header section has a fixed 118-pixel height. Its three rows total 32 + 32 + 29 = 93,
      ' and the header column's padding of 10 at the top and 10 at the bottom adds 20, which makes
      ' 113 if the padding is counted inside the section. Taller rows or padding therefore have
      ' about 5 pixels of room before they exceed the section.
      mainSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      'Header
      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      mainSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = mainFormSV.ApplicationColor, .ForeColor = mainFormSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

      ' The header column added just above takes its colours from mainFormSV and has the
      ' HEADER_PANEL id. This first row carries the title, with the user info label beside it.
      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = HeaderRowHeight})
      ' Setting the width to 100 percent lets the title take whatever width is left after the
      ' fixed 300-pixel user info cell next to it.
      mainSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      ' A fixed width, so the user info label keeps 300 pixels at the right of the row however
      ' wide the window is, and only the title cell shrinks.
      mainSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

      ' The second header row holds only the subtitle, across the full width. It is read back as
      ' ViewRows(1) just below.
      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = HeaderRowHeight})
      mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' The third header row is the toolbar. It uses the shorter RowHeight and is read back as
      ' ViewRows(2).
      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Each button has a fixed width and 10 pixels of right padding to separate it from the next
      ' one. The three buttons take 165 + 160 + 160 = 485 pixels, padding included if it is
      ' counted inside the cell.
      mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProjectButton, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
      mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditProjectButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
      mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LegacyProject_CanNotBeConvertedButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})

      ' A cell with no control and no size settings follows the buttons, so whatever space is left
      ' in the toolbar row goes to an empty cell with the library's default sizing.
      mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      'Content
      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      mainSections.Add(New ViewSection)
      ' The content column carries the CONTENT_PANEL id. The section added just above sets no
      ' height, so its size comes from the ViewSection defaults rather than a value in this
      ' method.
      mainSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      ' This builds the whole Main tab through GetMainPanel and registers it with the tab dock
      ' before the dock itself is placed below. Both steps go through the same _cfg.Fields.Tabs
      ' object, so the dock placed in the layout already holds the tab. The name given here is the
      ' one Initialise selects.
      _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())

      ' The content column gets one row with one cell, and that cell holds the tab dock, so the
      ' tabs fill the whole content area. This row is built by assigning its cell list directly
      ' instead of adding cells after AddViewRow, and no height or width is set on it.
      mainSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})
      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

      Return New LayoutPanel(mainSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the Main tab as one section of three columns. The left column holds the project's own
    ''' fields and the middle column holds the fields of the record it is mapped to. The right
    ''' column is an empty percent-sized filler. Rows in the left and middle columns are numbered 0
    ''' to 21 and line up by index: row n on the left sits beside row n in the middle. This is why
    ''' blank spacer rows appear in both columns.
    ''' </summary>
    Private Function GetMainPanel() As Panel

      ' These four margins are used only for the left column's padding. The middle and right
      ' columns hard-code 10 on every side, so changing these constants moves only the left
      ' column.
      Const TopMargin As Integer = 10
      Const LeftMargin As Integer = 10
      Const RightMargin As Integer = 10
      Const BottomMargin As Integer = 10

      ' Every form row in both columns uses this height. Each column has 22 rows, so it is 22 × 29
      ' = 638 pixels tall before padding.
      Const RowHeight As Integer = 29

      ' This is only used at the end to give the panel its minimum scroll size.
      Dim tmpSize As Size

      ' A fresh list for this panel alone, so nothing here changes the sections of the screen
      ' built in CreateScreen.
      Dim mainSections As New List(Of ViewSection)

      ' One section set to 100 percent height, so the three columns share the full height of the
      ' tab panel.
      mainSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

      'Left Column
      mainSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(LeftMargin, TopMargin, RightMargin, BottomMargin)})

      'Current Project
      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' The left column's heading takes the full width of row 0. Like every cell in the form, it
      ' has 6 pixels of bottom padding, which leaves the 29-pixel row about 23 pixels for the
      ' control.
      mainSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LegacyProjectText_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Row 1 is the only left-column row with four cells. Label widths here are 150, and the
      ' second label is 75 wide with 15 pixels of left padding to set it apart from the first text
      ' box.
      mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHClientIDTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      ' This row has two 100-percent text boxes, which share what is left after the fixed cells.
      ' With the left column at 450 and 10 pixels of padding on each side, 430 remain; taking away
      ' 150 and 75 leaves 205. If percent cells divide the remainder in proportion, as in a
      ' TableLayoutPanel, each box gets about 102 pixels.
      mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHClientIDTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' The 15-pixel left padding sits inside this label's fixed 75-pixel width, so about 60
      ' pixels are left for its text if padding is counted inside the cell.
      mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHClientSubIDTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 75, .Padding = New Padding(15, 0, 0, 6)})
      ' Its width is 100 percent, equal to the ClientID box, so the two boxes get the same share
      ' of the row's remaining width.
      mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHClientSubIDTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Rows 2 to 9 follow one pattern: a fixed 150-pixel label and a 100-percent text box. The
      ' box gets 430 − 150 = 280 pixels of the padded column.
      mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHProjectIDTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHProjectIDTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Rows 4 to 8 hold the date fields. Rows 4 to 7 sit beside the blank spacer rows 4 to 7 of
      ' the middle column, and row 8 sits beside MIDays.
      mainSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontLoadDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontLoadDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualFinishDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualFinishDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MISentToClientDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MISentToClientDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MISentToTCDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MISentToTCDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MIReceivedDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MIReceivedDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Row 9 lines up with the middle column's FileHolderUserDisplayName in row 9, pairing the
      ' report-name field with the matching display-name field.
      mainSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FileHolderCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FileHolderCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' This is a spacer row with no control. It keeps the rows below on the same indices as the
      ' middle column, where row 10 holds EndPoint. Removing it would shift ProjectOffice and
      ' every later pair out of line by one row.
      mainSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' From here down to row 21, each left row sits beside its counterpart in the middle column.
      ' ProjectOffice pairs with OfficeName, and each CCHReportName field pairs with the matching
      ' UserDisplayName field.
      mainSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectOfficeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectOfficeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AdminCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AdminCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxContactCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxContactCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CoordinatorCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CoordinatorCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesPersonCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesPersonCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontloaderCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontloaderCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(17).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PreparerCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(17).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PreparerCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ReviewerCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ReviewerCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(19).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SignerCCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(19).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SignerCCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Row 20 pairs with ProjectComplexityName in the middle column. The next row, 21, pairs
      ' ProjectStatus with the IsNotComplete checkbox and is the last row in both columns.
      mainSections(0).ViewColumns(0).ViewRows(20).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHProjectComplexityTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(20).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHProjectComplexityTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(0).ViewRows(21).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectStatusTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(0).ViewRows(21).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectStatusTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      'Middle Column
      mainSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 410, .Padding = New Padding(10, 10, 10, 10)})
      ' The middle column is 410 wide with 10 pixels of padding on each side, and it is read back
      ' as ViewColumns(1). Its rows restart at index 0 with their own heading.
      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MappedToText_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Middle-column labels are 160 wide, not 150, so the label and value edges do not line up
      ' exactly with the left column.
      mainSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' Row 1 is the only row with a button. The button's fixed 80-pixel cell and 6-pixel left
      ' padding come out of the width the ClientName box could otherwise use: 390 − 160 − 80 = 150
      ' pixels for the box.
      mainSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditClientButton, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(6, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Rows 2 and 3 sit beside ProjectID and ProjectName on the left.
      mainSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxYearTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxYearTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectTypeCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectTypeCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Rows 4 to 7 are empty spacers that sit beside the four date rows on the left. They keep
      ' MIDays and the fields below it on the same row indices as their left-hand partners.
      mainSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Row 8 sits beside MIReceivedDate on the left, the first field after the spacer rows.
      mainSections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MIDaysTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MIDaysTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FileHolderUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FileHolderUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' Row 10 is the middle column's only field in this block with no left-hand partner; the left
      ' column has a blank spacer in the same row.
      mainSections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EndPointTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EndPointTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OfficeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OfficeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AdminUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AdminUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxContactUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxContactUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CoordinatorUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CoordinatorUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(15).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesPersonUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(15).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesPersonUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(16).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontloaderUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(16).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontloaderUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(17).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PreparerUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(17).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PreparerUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(18).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ReviewerUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(18).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ReviewerUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(19).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SignerUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(19).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SignerUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      mainSections(0).ViewColumns(1).ViewRows(20).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectComplexityNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(20).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectComplexityNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mainSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = RowHeight})
      ' The checkbox gets the 100-percent cell like the text boxes, so its cell stretches to the
      ' column's width even though the control itself may be smaller.
      mainSections(0).ViewColumns(1).ViewRows(21).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsNotCompleteCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
      mainSections(0).ViewColumns(1).ViewRows(21).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsNotCompleteCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      'Right Column
      mainSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      ' The right column is the only percent-wide column, so it takes whatever width the tab has
      ' beyond the fixed 450 + 410 = 860 pixels of the first two columns. Its single 100-percent
      ' row fills the full height.
      mainSections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' This cell has no control, so the right column only takes up leftover space and shows
      ' nothing.
      mainSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      ' This sets the minimum scroll area to 1704 by 759. It is wider than the 860 pixels of fixed
      ' columns and taller than the 638 pixels of rows plus 20 of padding, so the left column's
      ' 658 fits inside it.
      tmpSize = New Size(1704, 759)
      ' With AutoScroll on and this minimum size, a tab area smaller than 1704 by 759 should show
      ' scroll bars rather than squeeze the fixed-size rows and columns. The size is set once here
      ' and not recalculated if rows are added.
      Return New Panel(mainSections) With {.AutoScrollMinSize = tmpSize, .AutoScroll = True}

    End Function

#End Region

  End Class
End Namespace
