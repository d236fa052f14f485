' Arranges existing controls into the project details screen by building nested lists of sections,
' columns, rows and cells that the layout library turns into panels. CreateScreen builds a
' fixed-height header with the title labels and a row of action buttons, then a content section
' whose only cell holds a tab dock. Each private panel builder lays out one tab page and is
' registered with the dock under a string key. Initialise selects the "Main" page by that same
' key. Every control except the separators comes from the configuration's Fields, so this class
' positions controls but does not create or wire them.
Option Strict On
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators

Namespace Project.Details
    ''' <summary>
    ''' Holds no state besides the configuration, so every screen it builds draws its labels, boxes,
    ''' buttons, grids and tab dock from the same Fields object.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Set once in the constructor and read by every method; nothing in this class checks it
        ''' for Nothing, so a missing configuration shows up at the first access to Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; no layout is built until CreateScreen is called.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Brings the Main tab to the front by name. The key "Main" must stay identical to the one
        ''' CreateScreen passes to AddTabToTabDock, because CreateScreen is the only place in this
        ''' class that registers that tab.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel of two sections: a 118 px header and a
        ''' content area holding the tab dock. The seven tab pages are built and handed to the dock
        ''' as a side effect, so the dock is filled by the time the returned panel is used.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' Sections, columns and rows are reached below by position, so every index assumes the
            ' matching Add call appended at the end; inserting a row means renumbering every later
            ' ViewRows index in the same column.
            Dim sections As New List(Of ViewSection)
            ' The header height of 118 px covers the three rows added below plus the column
            ' padding: 32 + 32 + 29 = 93 px of rows, plus 10 top and 10 bottom padding, gives 113
            ' px, leaving 5 px of slack. Taller rows need a matching change here.
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})
            ' The header column carries the library's header panel Id and the application colours,
            ' so the title area is styled apart from the content column added later.
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                })
            ' Row 0 of the header: the title label takes the width that the fixed 300 px user info
            ' label leaves beside it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            ' A percent width of 100 sits next to an absolute cell, so the title grows or shrinks
            ' with the window while the user info label keeps its 300 px.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
            ' Row 1 carries only the subtitle, stretched across the full width of the header
            ' column.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' Row 2 is the button strip, 29 px high, the shortest of the three header rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Each of the seven buttons in this row gets a fixed 160 px cell with 10 px right
            ' padding as the gap to its neighbour; seven of them take 7 × 160 = 1120 px of fixed
            ' width before the filler cell at the end.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditProjectButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProjectActionButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddTimesheetButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' Button order in the strip follows the order of these Add calls, so reordering
            ' buttons on screen means reordering these lines.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProjectButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ViewTaxReturnButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditLegacyProjectButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' Delete is the last real button; any new button must be added before the empty cell
            ' that ends the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteProjectButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' The empty trailing cell has no control and no size settings; it takes up whatever
            ' the seven fixed buttons leave, so the buttons stay packed to the left.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The content section sets no height, unlike the 118 px header, so its size comes from
            ' the library's defaults rather than from a value here.
            sections.Add(New ViewSection)
            ' The content column carries the library's content panel Id and, unlike the header
            ' column, sets no colours or padding.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                })

            ' Each tab page is built at the moment it is registered, and the string key is what
            ' Initialise and any other caller use to select it. Keys must stay unique among these
            ' seven calls; what the dock does with a repeated key is not decided here.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            ' The project action page holds the action grid and its own save and cancel buttons.
            _cfg.Fields.Tabs.AddTabToTabDock("ProjectAction", GetProjectActionPanel())
            ' The client extension type page puts an add button above its grid.
            _cfg.Fields.Tabs.AddTabToTabDock("ClientExtensionType", GetClientExtensionTypePanel())
            ' The last four pages share one single-grid layout and differ only in the grid they
            ' show.
            _cfg.Fields.Tabs.AddTabToTabDock("Project_Related", GetProject_RelatedPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Project_Child", GetProject_ChildPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ProjectQuality", GetProjectQualityPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("LegacyProject", GetLegacyProjectPanel())

            ' The content column gets one row with one cell holding the tab dock control. With no
            ' size settings on either, the dock's size follows the library defaults for that cell.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' Both sections are passed in at once; the Id marks the result as the screen panel,
            ' next to the header and content Ids set above.
            Return New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }

        End Function

        ''' <summary>
        ''' Builds the Main tab: a form of labelled read-only-looking fields in two fixed-width
        ''' columns, an empty filler column, and a 35 px footer with Cancel and Save. Row heights
        ''' and the scroll minimum at the end together decide when scroll bars appear.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' The form section takes the height left after the 35 px footer section added at the
            ' end.
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The left column is a fixed 500 px wide with 10 px padding on each side, leaving 480
            ' px for its cells. Most rows are a 140 px label and a percent-width field, so a field
            ' gets about 480 − 140 = 340 px, less any button in the same row.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' Most rows are 29 px high, and each cell has 6 px bottom padding (Padding is left,
            ' top, right, bottom), which keeps a gap between stacked rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' A fixed 80 px edit button follows the client name field, with 6 px left padding
            ' between the box and the button, so the text box shrinks by that much rather than the
            ' row growing wider.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditClientButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 80, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' From here on rows follow one pattern: a 140 px label cell, then a percent field
            ' cell. The ViewRows index in each pair must match the count of rows added so far in
            ' this column.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientRefTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientRefTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxYearTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxYearTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxAuthorityNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxAuthorityNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectTypeFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectTypeFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentProjectShortNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentProjectShortNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The parent project row carries a wider 130 px edit button, so its text box is
            ' narrower than the client name box in row 0, whose button is only 80 px.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditParentProjectButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' A separator row is a full-width cell in its own 29 px row, so it costs the same
            ' height as a field row; removing one shifts every later row index down by one.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FormQtyTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FormQtyTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Rows 9, 11 and 12 hold two label and field pairs. The second label has 15 px left
            ' padding to set it apart from the first field, and both fields are percent cells that
            ' share the width left after two 140 px labels, about 480 − 280 = 200 px between them.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectComplexityNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectComplexityNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsUrgentCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(15, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsUrgentCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Row 10 is 87 px, three times the usual 29 px, giving the complexity notes box room
            ' for several lines.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 87})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectComplexityNotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectComplexityNotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FilingMethodNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FilingMethodNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHFormIDTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(15, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHFormIDTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Row 12 pairs the original and composite due dates using the same two-pair pattern as
            ' rows 9 and 11.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalDueDateTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalDueDateTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompositeDueDateTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(15, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompositeDueDateTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Second separator, between the due dates and the location and workflow rows.
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentCountryNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentCountryNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OfficeNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OfficeNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkflowTypeNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkflowTypeNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Third and last separator in the left column; only the notes row follows it.
            sections(0).ViewColumns(0).ViewRows(17).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Row 18 is the only percent-height row in the left column, so the notes box absorbs
            ' all spare height. The fixed rows above add up to 17 × 29 + 87 = 580 px, plus 20 px
            ' of padding, giving 600 px before the notes get anything.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The middle column is a fixed 400 px with 10 px padding, so a 140 px label leaves
            ' about 240 px for its field.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 400, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' Column 1 restarts row indexes at 0; its ViewRows indexes count only rows added to
            ' this column, not the left column's.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Separators in this column sit at rows 1, 5, 9 and 13, splitting status, assignment,
            ' in-house timing, team role timing and delivery date into groups.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedToWorkflowStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedToWorkflowStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The assignee row holds a selector and a 37 px button with 6 px left padding beside
            ' it, so the selector keeps what is left after 140 px of label and 37 px of button.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedToUIDSelector_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedToUIDSelector, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedToUIDSelector_Button, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedToTeamRoleNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedToTeamRoleNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' In-house days, KPI days and KPI status form one group of three ordinary label and
            ' field rows.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InHouseDaysTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InHouseDaysTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InHouseKPIDaysTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InHouseKPIDaysTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InHouseKPIStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InHouseKPIStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Team role days, role KPI days and role KPI status repeat the in-house group's layout
            ' for the role figures.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamRoleDaysTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamRoleDaysTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RoleKPIDaysTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RoleKPIDaysTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RoleKPIStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RoleKPIStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The last row of the middle column; all 15 rows are fixed at 29 px, so this column
            ' needs 15 × 29 + 20 = 455 px, less than the left column's 600 px minimum.
            sections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.KPIDeliveryDateTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.KPIDeliveryDateTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})


            ' The third column has a percent width and one empty cell, so it absorbs all width
            ' beyond the 500 + 400 = 900 px of fixed columns and keeps the two form columns packed
            ' to the left.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' The footer section is a fixed 35 px, holding one 30 px row of buttons.
            sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
            sections(1).AddViewColumn(New ViewColumn())
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' The leading empty cell has no size settings and comes before the buttons, so it
            ' fills the left part of the row and pushes Cancel and Save to the right edge.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            ' Cancel comes before Save; each is 100 px with 10 px right padding, so the pair takes
            ' 200 px of fixed width.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' AutoScroll is on with a minimum scroll size of 1704 by 759. If the form section gets
            ' what the 35 px footer leaves, that minimum gives it 724 px, which is 124 px more
            ' than the left column's 600 px of fixed rows and padding, so the notes row keeps some
            ' height before scrolling.
            Return New Panel(sections) With {
                    .AutoScrollMinSize = New Drawing.Size(1704, 759),
                    .AutoScroll = True
                }
        End Function


        ''' <summary>
        ''' Builds the project action tab: a grid filling the page above the same 35 px Cancel and
        ''' Save footer used by the Main tab.
        ''' </summary>
        Private Function GetProjectActionPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' One percent section holds the grid, so the grid gets all the height the footer does
            ' not take.
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' A single full-width column with 10 px padding, and one full-height row, lets the
            ' grid cell stretch both ways.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The grid cell keeps the same 6 px bottom padding used by field cells, leaving a
            ' small gap above the footer.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectActionGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The footer repeats GetMainPanel's: 35 px section, 30 px row, leading filler cell,
            ' then two 100 px buttons.
            sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
            sections(1).AddViewColumn(New ViewColumn())
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' As on the Main tab, the empty first cell takes the free width so Cancel and Save sit
            ' at the right.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            ' These are this tab's own buttons, separate from MainCancelButton and MainSaveButton.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectActionCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectActionSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' Same 1704 px minimum width as the Main tab, but a minimum height of only 240 px,
            ' since the page has no stack of fixed rows.
            Return New Panel(sections) With {
                    .AutoScrollMinSize = New Drawing.Size(1704, 240),
                    .AutoScroll = True
                }
        End Function

        ''' <summary>
        ''' Two sections: a fixed 49 px strip holding the add button, above a percent-height section
        ''' holding the grid.
        ''' </summary>
        Private Function GetClientExtensionTypePanel() As Panel
            ' The first section is fixed at 49 px, which is exactly one 29 px row plus 10 px top
            ' and 10 px bottom column padding.
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 49})
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The add button column is 200 px wide; after 20 px of padding it leaves 180 px,
            ' enough for the 160 px button cell.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientExtensionType_AddClientExtensionTypeButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The second column of the button strip is a percent-width filler with an empty cell,
            ' keeping the add button at the left.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' The grid's section fills all height left after the 49 px strip, and its single
            ' percent row lets the grid stretch.
            sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientExtensionTypeGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Minimum scroll height is 229 px, of which 49 px goes to the fixed button strip,
            ' leaving 180 px for the grid area before scroll bars are needed.
            Return New Panel(sections) With {
                    .AutoScrollMinSize = New Drawing.Size(1704, 229),
                    .AutoScroll = True
                }
        End Function
        ''' <summary>
        ''' This and the next three builders are identical apart from the grid they place: one
        ''' full-size section, column, row and cell holding a single grid, with no buttons. A layout
        ''' change meant for all four has to be made in each.
        ''' </summary>
        Private Function GetProject_RelatedPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The related projects grid fills the page apart from 10 px column padding and 6 px
            ' bottom cell padding.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Project_RelatedGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Minimum scroll size 1704 by 200, shared by all four single-grid tabs.
            Return New Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1704, 200), .AutoScroll = True}
        End Function
        ''' <summary>
        ''' Same single-grid layout, holding the child project grid.
        ''' </summary>
        Private Function GetProject_ChildPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Project_ChildGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Same 1704 by 200 scroll minimum as the related projects tab.
            Return New Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1704, 200), .AutoScroll = True}
        End Function
        ''' <summary>
        ''' Same single-grid layout, holding the project quality grid.
        ''' </summary>
        Private Function GetProjectQualityPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProjectQualityGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Same 1704 by 200 scroll minimum as the other single-grid tabs.
            Return New Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1704, 200), .AutoScroll = True}
        End Function
        ''' <summary>
        ''' Last of the single-grid builders, holding the legacy project grid; CreateScreen
        ''' registers it under the key "LegacyProject".
        ''' </summary>
        Private Function GetLegacyProjectPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LegacyProjectGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Same 1704 by 200 scroll minimum; changing it here alone would make this tab scroll
            ' differently from the other three single-grid tabs.
            Return New Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1704, 200), .AutoScroll = True}
        End Function

    End Class
End Namespace
