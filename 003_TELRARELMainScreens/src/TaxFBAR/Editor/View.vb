' Builds the editor screen as nested layout objects (sections, columns, rows and cells), each cell
' holding a control taken from the Fields of the Configuration given to the constructor.
' CreateScreen is the only public function. It lays out a fixed-height header with title and
' subtitle labels, then a content section whose single cell holds the panel built by GetMainPanel.
' GetMainPanel arranges the data-entry controls in three fixed-width columns of label and field
' rows, then adds a footer with a separator and Delete, Cancel and Save buttons. Rows and columns
' are reached by position straight after being added, so the order of the Add calls fixes every
' index used.
Namespace TaxFBAR.Editor
''' <summary>
''' Keeps no state beyond the configuration. Each call to CreateScreen builds new section, column,
''' row and cell objects around the controls that _cfg.Fields supplies.
''' </summary>
Public Class View

  ''' <summary>
  ''' Set once in the constructor and read by both layout methods. Every control placed on screen
  ''' comes from _cfg.Fields, except the separator.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' The config is stored without a null check. A Nothing config only shows up when CreateScreen
  ''' first reads _cfg.Fields and a NullReferenceException is thrown.
  ''' </summary>
  Sub New(config As Configuration)
    _cfg = config
  End Sub


  ''' <summary>
  ''' Returns the outer screen: section 0 is the header and section 1 holds the main panel.
  ''' GetMainPanel runs while the content cell is being built, so an exception raised there leaves
  ''' this call without returning a screen.
  ''' </summary>
  Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    ' The sections are kept in a list and addressed by index below, so sections(0) and sections(1)
    ' mean the first and second Add calls.
    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
    ' Windows.Forms.SizeType.Absolute fixes the header at 88 px. Its two 32 px rows plus the
    ' column's 10 px top and 10 px bottom padding take 84 px, which leaves 4 px spare.
    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})
    ' The column takes its back and fore colors from MAINFORMSV instead of fixed values. Padding
    ' arguments run left, top, right, bottom. The Id is the shared HEADER_PANEL constant, so any
    ' code that matches columns by Id depends on this assignment.
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
      .BackColor = MAINFORMSV.ApplicationColor,
      .ForeColor = MAINFORMSV.ForeColor,
      .Padding = New Padding(10, 10, 10, 10)})
    ' AddViewRow appends, so this first row is ViewRows(0) and the title cell on the next line
    ' must go into index 0.
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
    ' A single cell at 100 percent gives the title label the whole width of the row inside the
    ' padding.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
    ' The subtitle row matches the title row at 32 px. It is ViewRows(1) only because it is the
    ' second row added to this column.
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
    ' This content section sets no height, so its size is left to the layout's defaults, unlike
    ' the fixed 88 px header above it.
    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
    ' Tagged with the CONTENT_PANEL constant, in the same way the header column carries
    ' HEADER_PANEL.
    sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
    ' This row is filled through a ViewCells list initializer instead of ViewCells.Add. Its only
    ' cell holds the main panel, with 5 px padding on the left and right and none on the top or
    ' bottom.
    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

    ' The whole screen is tagged SCREEN_PANEL, which completes the three constant Ids used on this
    ' screen.
    Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
  End Function

  ''' <summary>
  ''' Builds the editing area: section 0 holds three fixed-width columns of label and field pairs,
  ''' and section 1 holds the separator and action buttons. Nearly every row follows one pattern: a
  ''' fixed-width label cell, then the field at 100 percent, both with 6 px bottom padding, so a 29
  ''' px row leaves 23 px of height for each control.
  ''' </summary>
  Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
    ' 542 px is exactly the tallest column. Column 0 has thirteen 29 px rows and one 145 px row:
    ' 377 + 145 = 522, plus 10 px top and bottom padding = 542. A row added to column 0 needs this
    ' value raised by the same amount to keep the sum equal.
    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 542})

    ' The column widths are 500, 580 and 250 px, 1330 px in all. Here 10 px of padding on each
    ' side leaves 480 px, so under WinForms SizeType rules the 280 px label leaves 200 px for each
    ' 100 percent field.
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
    ' The n-th AddViewRow call in a column is ViewRows(n). Inserting a row therefore means
    ' renumbering every ViewRows index after it in the same column, or cells land in the wrong
    ' row.
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Every label in this column is 280 px wide, so the fields line up vertically at the same x
    ' offset.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BankNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BankNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CountryIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CountryIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TSJTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TSJTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountRefTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountRefTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    ' This is the only row in the panel taller than 29 px. At 145 px it gives the address box 139
    ' px of height after the 6 px bottom padding.
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 145})
    ' The label sits in the tall row at the same 280 px width as the other labels. Its vertical
    ' placement within the 145 px is left to the cell.
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BranchFullAddressTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BranchFullAddressTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    ' A third cell of 37 px, with 6 px left padding, puts the edit-address button beside the text
    ' box. The box's 100 percent share shrinks to 480 - 280 - 37 = 163 px.
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
    ' The row count continues at index 5 after the three-cell address row, and the two-cell
    ' pattern resumes.
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountCurrencyIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountCurrencyIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountOwnershipTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountOwnershipTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Rows 7 to 11 hold the SignatureAuthority fields, and rows 12 and 13 hold the
    ' JointAccountHolder fields. All keep the same 280 px label and 100 percent field pattern.
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityFirstNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityFirstNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityRelationshipTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityRelationshipTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityRefTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityRefTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityRefTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SignatureAuthorityRefTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Row 12 is the first of the two JointAccountHolder rows. Its index follows on from the eleven
    ' rows of ViewColumns(0) above.
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.JointAccountHolderTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.JointAccountHolderTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.JointAccountHolderRelationshipTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})
    ' Row 13 is the last row of column 0. It is the fourteenth row, and it completes the 522 px
    ' content height that the 542 px section height is based on.
    sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.JointAccountHolderRelationshipTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


    ' Second column: 580 - 20 padding = 560 px, minus the 260 px label, leaves 300 px per field.
    ' Its 17 rows of 29 px plus padding total 493 + 20 = 513 px, 29 px under the section height,
    ' so exactly one more 29 px row would fit.
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 580, .Padding = New Padding(10, 10, 10, 10)})
    ' Indices restart at ViewRows(0) here because they count rows within ViewColumns(1), not
    ' across the whole section.
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FBARAccountTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FBARAccountTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' OtherFBARAccountTypeNameTextBox sits in row 1, directly below FBARAccountTypeIDComboBox. Any
    ' link between the two is not made in this layout.
    sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OtherFBARAccountTypeNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OtherFBARAccountTypeNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PensionTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PensionTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PensionContributionTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PensionContributionTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Labels in this column are 260 px, 20 px narrower than in column 0, while the column itself
    ' is 80 px wider.
    sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UKContractBasedGroupPensionYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UKContractBasedGroupPensionYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SIPTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SIPTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SIPCriteriaYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SIPCriteriaYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LifeInsuranceTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LifeInsuranceTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TaxPreferredSavingsAccountTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TaxPreferredSavingsAccountTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CanadianTFSATypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CanadianTFSATypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CanadianRESPThresholdYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CanadianRESPThresholdYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UKCashISAYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UKCashISAYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OtherAccountMedicalYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OtherAccountMedicalYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OtherAccountCriteriaYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OtherAccountCriteriaYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountIncludesSharesYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountIncludesSharesYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(15).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountHoldsYearEndCashYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(15).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountHoldsYearEndCashYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' AccountCashAmtTextBox is the last row of this column. ViewRows(16) exists only because
    ' sixteen AddViewRow calls come before this one in ViewColumns(1).
    sections(0).ViewColumns(1).ViewRows(16).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountCashAmtTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(16).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountCashAmtTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


    ' Third column: 250 - 20 = 230 px, and the 160 px label leaves 70 px for each field, including
    ' the two date pickers. Nine 29 px rows plus padding use 261 + 20 = 281 px of the 542.
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 250, .Padding = New Padding(10, 10, 10, 10)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Rows 0 to 3 alternate, with each balance box followed by its USD box, so every pair shares
    ' the same 160 px label width.
    sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HighestPeakBalanceTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HighestPeakBalanceTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.USDHighestPeakBalanceTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.USDHighestPeakBalanceTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.YearEndBalanceTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.YearEndBalanceTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.USDYearEndBalanceTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.USDYearEndBalanceTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' OpenedThisYearYNAnswerIDComboBox is in row 4, directly above OpenDateDatePicker in row 5.
    ' This code only places them; it wires no behavior between them.
    sections(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OpenedThisYearYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OpenedThisYearYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' The date picker gets the same 70 px field width as the text boxes, since this row uses the
    ' same 160 px label and 100 percent split.
    sections(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OpenDateDatePicker_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OpenDateDatePicker, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' ClosedThisYearYNAnswerIDComboBox and CloseDateDatePicker repeat the rows 4 and 5 arrangement
    ' in rows 6 and 7.
    sections(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClosedThisYearYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClosedThisYearYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(2).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CloseDateDatePicker_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CloseDateDatePicker, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    ' Row 8 is the last row of column 2. It is the ninth row, which gives the 281 px column total.
    sections(0).ViewColumns(2).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.EarntInterestIncomeYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(2).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.EarntInterestIncomeYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    ' Footer height: one 5 px row and one 40 px row plus the column's 10 px bottom padding make
    ' exactly 55 px.
    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
    ' Unlike the three columns of section 0, this column sets no width. Its padding is 5 px left,
    ' 0 top, 5 px right and 10 px bottom.
    sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

    ' The 5 px row holds only the separator. It stays ViewRows(0), and the button row becomes
    ' ViewRows(1).
    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
    ' The Separator is the one control created here rather than taken from _cfg.Fields, so each
    ' GetMainPanel call makes a new one.
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
    ' In the 40 px button row, each button's 10 px top padding leaves 30 px of height.
    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})

    ' An empty ViewCell with no control and no size settings comes first. The three fixed 100 px
    ' buttons follow it in the order Delete, Cancel, Save, and whatever width this cell receives
    ' stays blank.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
    ' Delete and Cancel carry 10 px of right padding to space them from the next button.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
    ' Save is the last cell and has no right padding, so it ends at the column's 5 px right
    ' padding.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})


    ' The main panel is returned as a plain Panel with no Id. CreateScreen places it in its
    ' content cell.
    Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
  End Function

End Class
End Namespace
