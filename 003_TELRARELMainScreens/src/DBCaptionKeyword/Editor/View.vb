' Builds the caption keyword editor screen as a tree of RalnoRo layout objects, in which sections
' hold columns, columns hold rows, rows hold cells, and each cell wraps one control. CreateScreen
' makes the outer screen with a fixed-height header for the title and subtitle labels. While
' filling the content section it calls GetMainPanel, so the inner form panel exists before the
' outer LayoutPanel is constructed. GetMainPanel lays out label and text box pairs in two
' fixed-width columns over a footer holding a separator and a Cancel button. Apart from the
' separator and the panel GetMainPanel returns, every placed control comes from _cfg.Fields. Rows
' and cells are reached by position right after being added, so the order of the Add calls fixes
' each index.
Imports RalnoRo.WinForms

Namespace DBCaptionKeyword.Editor
	''' <summary>
	''' Holds nothing but the configuration, so each CreateScreen call builds fresh section, column,
	''' row and cell objects around whatever controls _cfg.Fields returns at that moment.
	''' </summary>
	Public Class View

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' View Layout
		'---------------------------------------------------------------
		'Panel (Screen)
		'      Panel (Window Frame Panel)
		'           Panel (Content)
		'				Panel (EDFrameContent)
		'				Panel (Footer)
		'---------------------------------------------------------------

		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' The configuration is stored without a check, so a Nothing value goes unnoticed until
		''' CreateScreen first reads _cfg.Fields, which then throws a NullReferenceException.
		''' </summary>
		Public Sub New(config As Configuration)
			' The field is ReadOnly, so the configuration cannot be replaced after construction;
			' in this class only its Fields member is ever read.
			_cfg = config
		End Sub

		''' <summary>
		''' Returns the outer screen, where section 0 is the header and section 1 the content. Three
		''' ids from RalnoRo.WinForms.Constants.View tag the pieces: HEADER_PANEL on the header
		''' column, CONTENT_PANEL on the content column and SCREEN_PANEL on the returned panel.
		''' These two columns are the only ones given ids; the columns built in GetMainPanel carry
		''' none.
		''' </summary>
		Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

			' The code below reads back sections(0) and sections(1) by position, so the header
			' section has to be added first and the content section second.
			Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

			' The header is fixed at 88 high. Its column stacks two 32-high rows for the title and
			' subtitle, plus 10 top and 10 bottom padding: 32 + 32 + 20 = 84, leaving 4 spare. If
			' either row grows by more than 4, or the padding grows, the total passes 88 unless
			' this height is raised as well. Header colors come from MAINFORMSV, while the content
			' column sets none.
			sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

			'Add a table to the top section for the Header.
			sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
									  .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor,
									  .ForeColor = MAINFORMSV.ForeColor,
									  .Padding = New Padding(10, 10, 10, 10)
								  })

			'Add Main Title row
			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
										   .HeightSizeType = SizeType.Absolute,
										   .Height = 32})
			'Add Main Title Cell
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
														  .Control = _cfg.Fields.HeaderPanelTitleLabel,
														  .WidthSizeType = SizeType.Percent, .Width = 100})

			'Add Main Sub Title row
			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
										   .HeightSizeType = SizeType.Absolute,
										   .Height = 32})
			'Add Main Sub Title Cell
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
														  .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
														  .WidthSizeType = SizeType.Percent, .Width = 100})

			'Add a table to the bottom section for the Content.
			sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
			' Unlike the header, the content section sets no height or size type, so its size is
			' left to the ViewSection defaults. The single cell in the row below calls
			' GetMainPanel() inside its object initializer, so every field row and the footer are
			' built during this call. The cell's 5 left and right padding is the only spacing
			' CreateScreen puts around that panel.
			sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

			'Add Content Row
			sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
											.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
														New RalnoRo.WinForms.Layout.Views.ViewCell With {
															.Control = GetMainPanel(),
															.Padding = New Padding(5, 0, 5, 0)}
														}
											})

			'Create the View
			Dim newScreenView = New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing)
			' The id is assigned on the instance after construction, because the constructor call
			' takes only the section list and Nothing. The caller therefore receives a panel
			' already tagged with SCREEN_PANEL.
			newScreenView.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
			Return newScreenView
		End Function

		''' <summary>
		''' Create parent panel and set it's padding and content.
		''' </summary>
		''' <returns></returns>
		Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
			' Builds its own section list, separate from CreateScreen's: here index 0 holds the
			' two field columns and index 1 is the footer added near the end. Each ViewRows(n)
			' call below comes straight after the matching AddViewRow, so n must equal the number
			' of rows already in that column. Inserting or removing a row means renumbering every
			' later index in the column; otherwise cells go into the wrong row or the index runs
			' past the end.
			Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

			' 687 is exactly what column 0 needs. Its 23 rows of 29 (indices 0 to 22) give 667,
			' and 10 top plus 10 bottom column padding bring this to 687. Adding one row to column
			' 0 means raising this by 29 to keep the sum in step. Column 1 needs only 4 × 29 + 75
			' + 20 = 211, so column 0 decides the height.
			sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 687})

			'Add Fields
			sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 750, .Padding = New Padding(10, 10, 10, 10)})

			' Every row of column 0 takes this shape: a 29-high row with a label cell fixed at 400
			' wide and a text box cell sized at 100 percent. Each cell has 6 bottom padding, which
			' leaves 23 of the 29 for its control. The column is 750 wide with 10 padding on each
			' side, so 730 lie inside it, and the label cell takes 400 of those.
			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_TaxYearTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_TaxYearTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' This is ViewRows(1) because exactly one row, the tax year pair, was added to column
			' 0 before it.
			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_YouTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_YouTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_CompanyNameTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_CompanyNameTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_CompanyWebAddressTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_CompanyWebAddressTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_ContactLinkTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_ContactLinkTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' Index 5 here counts the pairs above it, as every index in this column does: tax
			' year, You, company name, web address and contact link make five.
			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_FEIEEarningsThresholdTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_FEIEEarningsThresholdTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_ReceivedGiftThresholdTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_ReceivedGiftThresholdTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_ReceivedCorporateGiftThresholdTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_ReceivedCorporateGiftThresholdTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_GivenGiftThresholdTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_GivenGiftThresholdTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_FTEEarningsThresholdTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_FTEEarningsThresholdTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' Every label cell in column 0 uses the same fixed 400 width, so a label that needs
			' more room means changing the Width in its own cell here.
			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxHeadOfHouseholdDependentAgeTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxHeadOfHouseholdDependentAgeTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxChildTaxCreditDependentAgeTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxChildTaxCreditDependentAgeTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxDependentCountTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxDependentCountTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxPropertyCountTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MaxPropertyCountTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_HeadOfHouseholdDeductionTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_HeadOfHouseholdDeductionTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MarriedFilingJointlyDeductionTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_MarriedFilingJointlyDeductionTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(17).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_ForeignAssetThresholdTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(17).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_ForeignAssetThresholdTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' In rows 19 to 22, which label sits beside which text box is decided only by the row
			' index used in each pair of ViewCells.Add calls. Changing an index therefore moves
			' that control into another row.
			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(19).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(19).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(20).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SpecifiedForeignFinancialAssetThresholdTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(20).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(21).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(21).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Row 22 is the last row of column 0. A row appended after it needs index 23 and 29
			' more in the section height set at the top.
			sections(0).ViewColumns(0).ViewRows(22).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(22).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SpecifiedForeignFinancialAssetThresholdTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			'Second Column
			'Add Fields
			sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 290, .Padding = New Padding(10, 10, 10, 10)})

			' Column 1 is the second AddViewColumn on section 0, hence ViewColumns(1), and its row
			' indices restart at 0 because rows belong to their column. It is 290 wide with 10
			' padding on each side, which leaves 270. Each label cell takes a fixed 110 of that,
			' narrower than column 0's 400, and the two columns together span 750 + 290 = 1040.
			sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SingleNewLineTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_SingleNewLineTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_DoubleNewLineTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_DoubleNewLineTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_TripleNewLineTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Keyword_TripleNewLineTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Html_BoldTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Html_BoldTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' The bullet point row is the only field row taller than 29. At 75 high with 6 bottom
			' padding its cells get 69, against 23 in the other rows. Column 1's rows add up to 29
			' × 4 + 75 = 191, plus 20 padding, for 211 of the section's 687.
			sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 75})
			sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Html_BulletPointTextBox_Label,
																			  .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
			' This is the last field cell. The section appended next becomes sections(1) of this
			' method's list, so the footer code that follows refers to the footer by that index,
			' not to CreateScreen's content section.
			sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																			  .Control = _cfg.Fields.Html_BulletPointTextBox,
																			  .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


			'Add a section for the Footer.
			sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

			'Add Content Column
			sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
											   .Padding = New Padding(5, 0, 5, 10)})

			'Add Separator Row
			sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
										   .HeightSizeType = SizeType.Absolute,
										   .Height = 5})
			'Add Separator Cell
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
																  .Control = New RalnoRo.WinForms.Controls.Separators.Separator
																  })

			'Add Button Row
			sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
											.HeightSizeType = SizeType.Absolute,
											.Height = 40})

			'Add the toolbar cells 
			sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

			'Add the other cells
			sections(1).ViewColumns(0).ViewRows(1).ViewCells.AddRange(
					{
					 New RalnoRo.WinForms.Layout.Views.ViewCell With {
						  .Control = _cfg.Fields.MainCancelButton,
						  .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)
					 }}
								   )

			' The footer section is fixed at 55 high: its one column stacks a 5-high separator row
			' and a 40-high button row over 10 bottom padding, so 5 + 40 + 10 = 55. The first cell
			' in the button row carries no control, which makes the Cancel button the second cell.
			' That cell is 100 wide with 10 top padding, leaving the button 30 of the row's 40.
			' The returned Panel, with both sections, becomes the control of the content cell that
			' CreateScreen pads by 5 on each side.
			Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
		End Function

	End Class

End Namespace
