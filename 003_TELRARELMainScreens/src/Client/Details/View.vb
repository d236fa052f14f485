' Builds the client details screen as a tree of layout objects: sections hold columns, columns
' hold rows, and rows hold cells. Each cell places one control taken from the configuration's
' Fields, or stays empty as a spacer. CreateScreen makes a fixed-height header and a content
' section whose single cell holds the tab dock, after adding two tab pages built by GetMainPanel
' and GetCCHExportErrorPanel. Initialise selects a page by the same "Main" key used when that page
' is added, so the two strings must stay in step. The class only sets placement, sizes and padding
' for controls it is given.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.UI

Namespace Client.Details

Public Class View

  ''' <summary>
  ''' Source of every control placed on the screen, through its Fields; set once in the constructor
  ''' and read by every method.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Stores the configuration without checking it; a Nothing value is not caught here and would
  ''' surface as a NullReferenceException on the first access to _cfg.Fields.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  Public Sub Initialise()
    ' Selects the tab by key; "Main" matches the key under which CreateScreen adds the panel built
    ' by GetMainPanel.
    _cfg.Fields.Tabs.SelectTab("Main")
  End Sub

  ''' <summary>
  ''' Builds the whole screen: section 0 is the header and section 1 holds the tab dock. Rows and
  ''' cells are reached by hard-coded indexes such as ViewRows(2), which rely on AddViewRow
  ''' appending in call order. Inserting a row therefore means renumbering every later index in the
  ''' same column.
  ''' </summary>
  Public Function CreateScreen() As LayoutPanel

    ' The header's 118 height holds its three rows (32 + 32 + 29 = 93) plus the column's 10-pixel
    ' top and bottom padding, 113 in all.
    Dim screenSections As New List(Of ViewSection)
    screenSections.Add(New ViewSection() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 118
    })

    ' The header column takes its colours from MAINFORMSV and carries the shared HEADER_PANEL id.
    screenSections(0).AddViewColumn(New ViewColumn() With {
      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
      .BackColor = MAINFORMSV.ApplicationColor,
      .ForeColor = MAINFORMSV.ForeColor,
      .Padding = New Padding(10, 10, 10, 10)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 32
    })
    ' Row 0 pairs a percent-sized title cell with a user-info cell fixed at 300 wide.
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelTitleLabel,
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
      .WidthSizeType = SizeType.Absolute,
      .Width = 300
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 32
    })
    ' The subtitle has the second row to itself at 100 percent.
    screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })

    ' Row 2 is 29 high, the same height GetMainPanel uses for its input rows, and holds the three
    ' action buttons.
    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })
    ' Each button cell is 160 wide with 10 pixels of right padding, which forms the gap between
    ' neighbouring buttons; the three buttons take 480 in all.
    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DeleteButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 10, 0)
    })
    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MarkAsReadyToSendToCCHButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 10, 0)
    })
    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AddProjectButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 10, 0)
    })

    ' This cell has no control and places nothing; it only fills out the row after the buttons.
    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

    ' Unlike the header, the content section sets no height, so it uses the section's default
    ' sizing.
    screenSections.Add(New ViewSection)
    screenSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

    ' Both tab pages are built and added to the dock before the dock is placed in the layout. The
    ' keys "Main" and "CCHExportError" are how the pages are addressed later, as Initialise does
    ' with "Main".
    _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
    _cfg.Fields.Tabs.AddTabToTabDock("CCHExportError", GetCCHExportErrorPanel())
    ' Here the cell list is set directly in the initializer rather than added after AddViewRow.
    ' The result is one row whose only cell holds the tab dock.
    screenSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
      .ViewCells = New List(Of ViewCell)({
      New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
    })
   })

    ' The returned LayoutPanel carries the SCREEN_PANEL id, alongside the HEADER_PANEL and
    ' CONTENT_PANEL ids set on its columns.
    Return New LayoutPanel(screenSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
  End Function

  ''' <summary>
  ''' Builds the main tab. Section 0 has three columns side by side: 600 fixed, 550 fixed, then a
  ''' percent filler. Section 1 is a 35-high footer with Cancel and Save. Within each column, every
  ''' field is one ViewRow made of a label cell and a control cell. The order of the AddViewRow
  ''' calls therefore decides both the on-screen order and the index each later ViewRows(n) must
  ''' use.
  ''' </summary>
  Private Function GetMainPanel() As Panels.Panel

    Dim screenSections As New List(Of ViewSection)
    ' The field area is sized by percent, while the footer section added at the end is fixed at
    ' 35.
    screenSections.Add(New ViewSection() With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })

    ' The left column is 600 wide with 10 padding on each side, leaving about 580 for label and
    ' field. After a 160 label, each text field gets roughly 420.
    screenSections(0).AddViewColumn(New ViewColumn() With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 600,
      .Padding = New Padding(10, 10, 10, 10)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    ' Every cell in these rows has 6 pixels of bottom padding. In a 29-high row the control
    ' therefore gets 23, and the 6 pixels form the gap to the next row.
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.FirstNameTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Field cells are 100 percent wide, so they take the width the fixed 160 label leaves in the
    ' row.
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.FirstNameTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Rows 1 to 13 repeat the same pattern: a 29-high row with a 160 label and a percent-width
    ' field. Their indexes run from 0 to 13 in the order the rows are added here.
    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MiddleNameTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MiddleNameTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.LastNameTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.LastNameTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientRefTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientRefTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CompositeSocialSecurityNoTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CompositeSocialSecurityNoTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CompositeEmailAddressTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CompositeEmailAddressTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.SpouseEmailAddressTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.SpouseEmailAddressTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.PhoneNoTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The phone row splits its width three ways: the country code combo at 160, a 6-wide empty
    ' spacer, then the number box. Worked through: 580 - 160 label - 160 combo - 6 spacer leaves
    ' about 254 for the number.
    screenSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.PhoneCodeCountryIDComboBox,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Spacer cell with no control, keeping the combo and the number box 6 pixels apart.
    screenSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 6
    })

    screenSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.PhoneNoTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.OfficeIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.OfficeIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CurrentCountryIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CurrentCountryIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AffiliationIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AffiliationIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.TaxContactUIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.TaxContactUIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AdminUIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AdminUIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.SalesPersonUIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.SalesPersonUIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The middle column is 550 wide with 10 padding per side, leaving about 530. Its labels are
    ' 150 wide instead of 160, and its row indexes start again at 0.
    screenSections(0).AddViewColumn(New ViewColumn() With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 550,
      .Padding = New Padding(10, 10, 10, 10)
    })

    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.LastConfirmedTaxYearTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.LastConfirmedTaxYearTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The edit button sits in a 37-wide cell with 6 left padding. In this row about 530 - 150 - 37
    ' = 343 remains for the tax year box.
    screenSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.Main_EditTaxReturnButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 37,
      .Padding = New Padding(6, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.BirthDateTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.BirthDateTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.OccupationTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.OccupationTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The two address rows are 116 high, four times the usual 29.
    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 116
    })

    screenSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ResidentialFullAddressTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ResidentialFullAddressTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 116
    })

    screenSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CorrespondenceFullAddressTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CorrespondenceFullAddressTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientExportStatusNameTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientExportStatusNameTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.SentToCCHTextTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.SentToCCHTextTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    ' Check-box rows put two label/box pairs side by side: a 150 label, a 40 box, then a 190 label
    ' with 15 left padding to separate the pairs. The last box takes the remaining width, about
    ' 530 - 380 = 150.
    screenSections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HasUserCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HasUserCheckBox,
      .WidthSizeType = SizeType.Absolute,
      .Width = 40,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HasTaxReturnReminderCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 190,
      .Padding = New Padding(15, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HasTaxReturnReminderCheckBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    screenSections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsActiveCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsActiveCheckBox,
      .WidthSizeType = SizeType.Absolute,
      .Width = 40,
      .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HasTwoFactorCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 190,
      .Padding = New Padding(15, 0, 0, 6)
    })

    screenSections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HasTwoFactorCheckBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The right column takes the width left after the two fixed columns. It holds only an empty
    ' cell, so it places no controls.
    screenSections(0).AddViewColumn(New ViewColumn() With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    screenSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })

    screenSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })


    ' The footer section is fixed at 35 high, and its single row takes 30 of that.
    screenSections.Add(New ViewSection() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 35
    })

    screenSections(1).AddViewColumn(New ViewColumn())
    screenSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 30
    })

    ' This empty cell comes first, so the two 100-wide Cancel and Save buttons follow it at the
    ' end of the row.
    screenSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

    screenSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MainCancelButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)
    })

    screenSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MainSaveButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)
    })


    ' Scrolling begins once the panel is narrower than 1150, exactly the 600 + 550 of the two
    ' fixed columns, or shorter than 447.
    Dim form = New Panels.Panel(screenSections) With {
      .AutoScrollMinSize = New Size(1150, 447),
      .AutoScroll = True
    }

    Return form

  End Function

  ''' <summary>
  ''' Builds the error tab from one section, column, row and cell, each at 100 percent. The response
  ''' text box thus fills the page inside the column's 10 pixels of padding.
  ''' </summary>
  Private Function GetCCHExportErrorPanel() As Panels.Panel

    Dim screenSections As New List(Of ViewSection)
    screenSections.Add(New ViewSection() With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })

    screenSections(0).AddViewColumn(New ViewColumn() With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })

    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CCHResponseTextTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Uses the same 1150 by 447 scroll minimum as the main panel, so both tabs start scrolling at
    ' the same size.
    Dim form = New Panels.Panel(screenSections) With {
      .AutoScrollMinSize = New Size(1150, 447),
      .AutoScroll = True
    }

    Return form

  End Function

End Class

End Namespace
