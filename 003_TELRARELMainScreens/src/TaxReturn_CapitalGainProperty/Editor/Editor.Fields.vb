' Builds the controls and the grid column set for an editor that lists the real-property capital
' gain rows of one tax return. The constructor creates the header labels, the Save, Close and Add
' buttons, and a yes/no combo box with its label. It tags the data-changing controls with the "TDO
' Submissions" security group. It then fills every shared property of Grid_Columns with a
' GridColumn and only afterwards constructs the Grid from that structure's type. ClientID,
' TaxReturnID and the nullable flags start empty and are public, so other code must set them. The
' columns live in shared properties, so each new Fields instance replaces the column objects that
' every other instance sees.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Helpers


Namespace TaxReturn_CapitalGainProperty.Editor

    ''' <summary>
    ''' Holds the screen's controls and state values. Only the three header label properties are
    ''' declared as IFields members; every other property is reached through this class directly.
    ''' </summary>
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Configuration passed to the constructor. Because the field is ReadOnly, it is fixed for
        ''' the lifetime of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Fields"

        ''' <summary>
        ''' The constructor creates this label with a 14-point white font and the fixed title
        ''' caption, so anything assigned before construction is replaced.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the title and subtitle labels, this label is not created in the constructor, so
        ''' it stays Nothing until something assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' This is nullable but starts with a fixed value, so a HasValue test returns True unless
        ''' the value is cleared.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4860

        '''''' CONTROL BUTTONS ''''''
        Public Property MainSaveButton As Button
        ''' <summary>
        ''' The constructor gives Close no IsDataAction flag and no security group, unlike Save and
        ''' Add.
        ''' </summary>
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Created with IsDataAction set and the "TDO Submissions" group, the same settings as
        ''' MainSaveButton.
        ''' </summary>
        Public Property Main_AddTaxCapitalGainPropertyButton As Button

        ' ----------------------------------------------------------------------
        '   FIELDS
        ' ----------------------------------------------------------------------

        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' These nullable flags have three states. Nothing means "not yet set", and any code that
        ''' reads them must treat that apart from False.
        ''' </summary>
        Public Property HasTaxCapitalGainProperty As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing

        ''' <summary>
        ''' This per-instance state value is separate from Grid_Columns.TaxReturnID, which is a
        ''' shared hidden grid column with the same name.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' Nullable like the flags above, so Nothing must be handled apart from False.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        ''' <summary>
        ''' The caption label that pairs with the combo box below. The constructor gives both the
        ''' same security group.
        ''' </summary>
        Public Property CapitalGainPropertyYNAnswerIDComboBox_Label As Label
        ''' <summary>
        ''' The only control here whose DesignPermissionType the constructor sets explicitly, to
        ''' ReadWrite.
        ''' </summary>
        Public Property CapitalGainPropertyYNAnswerIDComboBox As ComboBox

        ''' <summary>
        ''' Built as the last step of the constructor, after all Grid_Columns properties exist.
        ''' </summary>
        Public Property Grid As Grid

#End Region

        ''' <summary>
        ''' Order matters here. All Grid_Columns shared properties are assigned before the Grid is
        ''' created at the end. The Grid receives only GetType(Grid_Columns), not the column
        ''' objects, so if it reads those properties when it is built, any column assigned later
        ''' would still be Nothing at that point.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            Me._cfg = configuration

            ' ----------------------------------------------------------------------
            '   FORM LABELS 
            ' ----------------------------------------------------------------------

            Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False), .ForeColor = Color.White, .Caption = "Real Property Capital Gains"}
            ' Only the font (12-point) and a yellow color are set here; no caption is given in
            ' this constructor.
            Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False), .ForeColor = Color.Yellow}

            ' ----------------------------------------------------------------------
            '   MAIN ACTION BUTTONS 
            ' ----------------------------------------------------------------------
            Me.MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' The Save button has no Name, while Close is named "CancelButton" and Add is named
            ' "AddTaxCapitalGainProperty". Code that finds buttons by Name cannot find Save that
            ' way.
            Me.MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Save, Add, the combo box, its label and most grid columns all use this same group
            ' string. Renaming the group means changing each occurrence in this constructor.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' A height of 23 matches the combo box, while the two main buttons use 29.
            Me.Main_AddTaxCapitalGainPropertyButton = New Button() With {.Caption = "&Add Real Property Capital Gain", .Name = "AddTaxCapitalGainProperty", .Height = 23, .IsDataAction = True}

            ' The group is assigned after the With block because it is a member of
            ' ControlPermissions, not of Button itself.
            Me.Main_AddTaxCapitalGainPropertyButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' ----------------------------------------------------------------------
            '   GRID CONTROL 
            ' ----------------------------------------------------------------------

            Me.CapitalGainPropertyYNAnswerIDComboBox = New ComboBox() With {.Name = "CapitalGainPropertyYNAnswerIDComboBox", .Height = 23}
            ' The combo box gets the shared group string, like the buttons.
            Me.CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Setting the design permission to ReadWrite applies only to this combo box; the
            ' labels and buttons keep their defaults.
            Me.CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            ' The caption text includes its own colon and question mark, so nothing else needs to
            ' append them.
            Me.CapitalGainPropertyYNAnswerIDComboBox_Label = New Label() With {.Caption = "Property Capital Gains?:"}

            ' The label also gets the group, so it is governed by the same permission setting as
            ' the combo box it describes.
            Me.CapitalGainPropertyYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Six bookkeeping columns share one shape: text type, no caption, hidden, no group
            ' string, and a name equal to the property name. They are created first, ahead of
            ' every data column.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This one differs from its five neighbours. It passes 21 as the fourth argument and
            ' pins the column to the left instead of PinnedColumnPosition.None.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The hidden numeric ID column takes its name from
            ' TaxCapitalGainProperty_List.Fields.TAXCAPITALGAINPROPERTYID. The Grid constructor at
            ' the end receives that same constant.
            Grid_Columns.TaxCapitalGainPropertyID = New GridColumn(TaxCapitalGainProperty_List.Fields.TAXCAPITALGAINPROPERTYID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Also hidden and numeric. Its name constant comes from the list's field set, not from
            ' the Fields.TaxReturnID property of this class.
            Grid_Columns.TaxReturnID = New GridColumn(TaxCapitalGainProperty_List.Fields.TAXRETURNID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the first visible data column. From here on, each data column is ReadOnly
            ' and carries "TDO Submissions" as its fourteenth argument. Each column sets a number
            ' in either the fourth or the eleventh argument, never both. Here the eleventh is 129.
            Grid_Columns.PropertyShortAddress = New GridColumn(TaxCapitalGainProperty_List.Fields.PROPERTYSHORTADDRESS, ColumnType.Text, "Property Address", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf puts a carriage-return/line-feed pair inside the caption, splitting it into
            ' "Capital Gain" and "Recipient".
            Grid_Columns.TSJTypeName = New GridColumn(TaxCapitalGainProperty_List.Fields.TSJTYPENAME, ColumnType.Text, "Capital Gain" & vbCrLf & "Recipient", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Date columns are created with ColumnType.Text, a 90 in the fourth argument, centered
            ' alignment and two "dd MMM yyyy" format strings. That format gives a two-digit day,
            ' an abbreviated month name and a four-digit year. SaleDate, MortgageOriginationDate,
            ' SettlementDate and MortgageLastNegotiatedDate repeat this exact pattern.
            Grid_Columns.PurchaseDate = New GridColumn(TaxCapitalGainProperty_List.Fields.PURCHASEDATE, ColumnType.Text, "Purchase Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.SaleDate = New GridColumn(TaxCapitalGainProperty_List.Fields.SALEDATE, ColumnType.Text, "Sale Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Each yes/no answer-name column passes 15 as the eleventh argument: property
            ' improvement, ever rented, primary residence, other sale, home exclusion and
            ' settlement.
            Grid_Columns.PropertyImprovement_YNAnswerName = New GridColumn(TaxCapitalGainProperty_List.Fields.PROPERTYIMPROVEMENT_YNANSWERNAME, ColumnType.Text, "Property" & vbCrLf & "Improvement?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EverRented_YNAnswerName = New GridColumn(TaxCapitalGainProperty_List.Fields.EVERRENTED_YNANSWERNAME, ColumnType.Text, "Ever Rented?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separator columns use ColumnType.ColumnSeparator, have no caption, pass 5 in the
            ' fourth argument and get no group. They split the grid into blocks: property details,
            ' purchase amounts, sale amounts, residence questions, mortgage dates, settlement
            ' amounts and the last negotiated date.
            Grid_Columns.PostSeparator116464 = New GridColumn("PostSeparator116464", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Currency code columns have an empty caption and pass 3 as the eleventh argument.
            ' This purchase code and the settlement code are right-aligned, while the sale code is
            ' left-aligned.
            Grid_Columns.CurrencyCode = New GridColumn(TaxCapitalGainProperty_List.Fields.CURRENCYCODE, ColumnType.Text, String.Empty, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "#####,###,###,###,##0.00" is a .NET custom numeric format. Leading # places are
            ' dropped, groups are separated, and at least one integer digit and exactly two
            ' decimals are kept. So 1234567.5 shows as "1,234,567.50" and 0 shows as "0.00". "n2"
            ' is the standard two-decimal number format and gives the same digits with the
            ' culture's separators.
            Grid_Columns.PurchasePrice = New GridColumn(TaxCapitalGainProperty_List.Fields.PURCHASEPRICE, ColumnType.Number, "Purchase Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' This is one of only three columns with ColumnSummaryType.Sum, together with USD sale
            ' price and USD selling expenses. Each passes the same custom numeric format for its
            ' summary. The local-currency amounts beside them have no summary because they can mix
            ' currencies.
            Grid_Columns.USDPurchasePrice = New GridColumn(TaxCapitalGainProperty_List.Fields.USDPURCHASEPRICE, ColumnType.Number, "USD" & vbCrLf & "Purchase Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The composite exchange rate text columns (purchase, sale, origination and
            ' settlement) each pass 75 as the eleventh argument and are left-aligned.
            Grid_Columns.CompositePurchaseExchangeRateDateText = New GridColumn(TaxCapitalGainProperty_List.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT, ColumnType.Text, "Purchase Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Ends the purchase block, which holds the currency code, the local price, the USD
            ' price and the rate text.
            Grid_Columns.PostSeparator131346 = New GridColumn("PostSeparator131346", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The sale block starts with its own currency code column, so the purchase and sale
            ' currencies are shown separately.
            Grid_Columns.SaleCurrencyCode = New GridColumn(TaxCapitalGainProperty_List.Fields.SALECURRENCYCODE, ColumnType.Text, String.Empty, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Not summed, unlike its USD counterpart.
            Grid_Columns.SalePrice = New GridColumn(TaxCapitalGainProperty_List.Fields.SALEPRICE, ColumnType.Number, "Sale Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Summed with the same two-decimal format used for its cell values.
            Grid_Columns.USDSalePrice = New GridColumn(TaxCapitalGainProperty_List.Fields.USDSALEPRICE, ColumnType.Number, "USD Sale Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The header text is split over two lines by vbCrLf. The value uses the same
            ' two-decimal formats as the other amounts.
            Grid_Columns.SaleExpenseAmt = New GridColumn(TaxCapitalGainProperty_List.Fields.SALEEXPENSEAMT, ColumnType.Number, "Selling Expenses" & vbCrLf & "Amount", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The third and last summed column in the grid.
            Grid_Columns.USDSaleExpenseAmt = New GridColumn(TaxCapitalGainProperty_List.Fields.USDSALEEXPENSEAMT, ColumnType.Number, "USD Selling" & vbCrLf & "Expenses Amount", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' This text column passes 103 as the eleventh argument, the second largest after the
            ' 129 used by the address column.
            Grid_Columns.ShortSaleExpenseText = New GridColumn(TaxCapitalGainProperty_List.Fields.SHORTSALEEXPENSETEXT, ColumnType.Text, "Selling Expenses" & vbCrLf & "Description", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Closes the sale block's data columns. The separator that follows divides it from the
            ' residence questions.
            Grid_Columns.CompositeSaleExchangeRateDateText = New GridColumn(TaxCapitalGainProperty_List.Fields.COMPOSITESALEEXCHANGERATEDATETEXT, ColumnType.Text, "Sale Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PostSeparator131349 = New GridColumn("PostSeparator131349", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Starts the block of three yes/no residence questions. Each has a two-line caption
            ' and a 15 in the eleventh argument.
            Grid_Columns.PrimaryResidence_YNAnswerName = New GridColumn(TaxCapitalGainProperty_List.Fields.PRIMARYRESIDENCE_YNANSWERNAME, ColumnType.Text, "Primary" & vbCrLf & "Residence?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OtherSale_YNAnswerName = New GridColumn(TaxCapitalGainProperty_List.Fields.OTHERSALE_YNANSWERNAME, ColumnType.Text, "Sold Any" & vbCrLf & "Other Home?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the last of the residence questions; a separator follows.
            Grid_Columns.HomeExclusion_YNAnswerName = New GridColumn(TaxCapitalGainProperty_List.Fields.HOMEEXCLUSION_YNANSWERNAME, ColumnType.Text, "Home" & vbCrLf & "Exclusion?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PostSeparator116475 = New GridColumn("PostSeparator116475", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Starts the mortgage block with the settled yes/no answer, followed by the
            ' origination and settlement date columns.
            Grid_Columns.Settlement_YNAnswerName = New GridColumn(TaxCapitalGainProperty_List.Fields.SETTLEMENT_YNANSWERNAME, ColumnType.Text, "Mortgage" & vbCrLf & "Settled?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MortgageOriginationDate = New GridColumn(TaxCapitalGainProperty_List.Fields.MORTGAGEORIGINATIONDATE, ColumnType.Text, "Origination" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Uses the same text type and "dd MMM yyyy" formatting as the other date columns.
            Grid_Columns.SettlementDate = New GridColumn(TaxCapitalGainProperty_List.Fields.SETTLEMENTDATE, ColumnType.Text, "Settlement" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.PostSeparator116489 = New GridColumn("PostSeparator116489", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Right-aligned like the purchase currency code, with an empty caption and 3 as the
            ' eleventh argument.
            Grid_Columns.SettlementCurrencyCode = New GridColumn(TaxCapitalGainProperty_List.Fields.SETTLEMENTCURRENCYCODE, ColumnType.Text, String.Empty, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses the two-decimal formats; no summary is set.
            Grid_Columns.SettlementAmt = New GridColumn(TaxCapitalGainProperty_List.Fields.SETTLEMENTAMT, ColumnType.Number, "Settlement" & vbCrLf & "Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' "##0.###" shows up to three decimals and drops trailing zeros, so 1234.5 shows as
            ' "1,234.5" and 1234 as "1,234". The paired "g3" standard format keeps at most three
            ' significant digits.
            Grid_Columns.USDMortgageOriginationAmt = New GridColumn(TaxCapitalGainProperty_List.Fields.USDMORTGAGEORIGINATIONAMT, ColumnType.Number, "USD Settlement Amt" & vbCrLf & "at Origination Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.CompositeMortgageOriginationExchangeRateDateText = New GridColumn(TaxCapitalGainProperty_List.Fields.COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT, ColumnType.Text, "Origination Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses the two-decimal pair, unlike the origination and difference amounts around it,
            ' which use the three-decimal pair.
            Grid_Columns.USDSettlementAmt = New GridColumn(TaxCapitalGainProperty_List.Fields.USDSETTLEMENTAMT, ColumnType.Number, "USD Settlement Amt" & vbCrLf & "at Settlement Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            Grid_Columns.CompositeSettlementExchangeRateDateText = New GridColumn(TaxCapitalGainProperty_List.Fields.COMPOSITESETTLEMENTEXCHANGERATEDATETEXT, ColumnType.Text, "Settlement Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Uses the same "##0.###" and "g3" pair as the USD origination amount.
            Grid_Columns.USDSettlementAmtDiff = New GridColumn(TaxCapitalGainProperty_List.Fields.USDSETTLEMENTAMTDIFF, ColumnType.Number, "USD Settlement" & vbCrLf & "Amt Difference", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

            ' The last separator. It sets the mortgage last-negotiated date apart from the
            ' settlement amounts.
            Grid_Columns.PostSeparator131405 = New GridColumn("PostSeparator131405", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Follows the same date column pattern as the other four date columns.
            Grid_Columns.MortgageLastNegotiatedDate = New GridColumn(TaxCapitalGainProperty_List.Fields.MORTGAGELASTNEGOTIATEDDATE, ColumnType.Text, "Mortgage Last" & vbCrLf & "Negotiated Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

            ' This is the only column with ColumnType.Button, the only ReadWrite column, and the
            ' only one passing True as the seventh argument. It is pinned to the right and
            ' captioned ">>". Its name string differs from the property name, so code that looks
            ' the column up by name must use "GRID_EDITTAXCAPITALGAINPROPERTYBUTTON".
            Grid_Columns.EditTaxCapitalGainPropertyButton = New GridColumn("GRID_EDITTAXCAPITALGAINPROPERTYBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built last so that every Grid_Columns property is already assigned. It passes the
            ' structure's type, the same ID field constant as the hidden ID column, ReadWrite, and
            ' the shared group string.
            Me.Grid = New Grid("Grid", GetType(Grid_Columns), TaxCapitalGainProperty_List.Fields.TAXCAPITALGAINPROPERTYID, PermissionType.ReadWrite, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

        End Sub

        ''' <summary>
        ''' Friend visibility limits these columns to this assembly. Because every property is
        ''' Shared, there is one set for all Fields instances, and each constructor call overwrites
        ''' it. To add a column, declare a shared property here and assign it in the constructor
        ''' before the Grid is created.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Declaration order matches the constructor's assignment order, and the constructor
            ''' assigns each of the 46 properties.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Hidden, and matched by the ID field constant passed to the Grid constructor.
            ''' </summary>
            Public Shared Property TaxCapitalGainPropertyID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property PropertyShortAddress As GridColumn
            Public Shared Property TSJTypeName As GridColumn
            Public Shared Property PurchaseDate As GridColumn
            Public Shared Property SaleDate As GridColumn
            Public Shared Property PropertyImprovement_YNAnswerName As GridColumn
            Public Shared Property EverRented_YNAnswerName As GridColumn
            ''' <summary>
            ''' The separator properties only hold layout columns. Their names come from the string
            ''' in their own column definitions, not from a list field constant.
            ''' </summary>
            Public Shared Property PostSeparator116464 As GridColumn
            ''' <summary>
            ''' The first of three currency code columns, one each for purchase, sale and
            ''' settlement.
            ''' </summary>
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property PurchasePrice As GridColumn
            ''' <summary>
            ''' Summed, like USDSalePrice and USDSaleExpenseAmt.
            ''' </summary>
            Public Shared Property USDPurchasePrice As GridColumn
            Public Shared Property CompositePurchaseExchangeRateDateText As GridColumn
            Public Shared Property PostSeparator131346 As GridColumn
            Public Shared Property SaleCurrencyCode As GridColumn
            Public Shared Property SalePrice As GridColumn
            Public Shared Property USDSalePrice As GridColumn
            Public Shared Property SaleExpenseAmt As GridColumn
            Public Shared Property USDSaleExpenseAmt As GridColumn
            Public Shared Property ShortSaleExpenseText As GridColumn
            Public Shared Property CompositeSaleExchangeRateDateText As GridColumn
            Public Shared Property PostSeparator131349 As GridColumn
            Public Shared Property PrimaryResidence_YNAnswerName As GridColumn
            Public Shared Property OtherSale_YNAnswerName As GridColumn
            Public Shared Property HomeExclusion_YNAnswerName As GridColumn
            Public Shared Property PostSeparator116475 As GridColumn
            Public Shared Property Settlement_YNAnswerName As GridColumn
            Public Shared Property MortgageOriginationDate As GridColumn
            Public Shared Property SettlementDate As GridColumn
            Public Shared Property PostSeparator116489 As GridColumn
            Public Shared Property SettlementCurrencyCode As GridColumn
            Public Shared Property SettlementAmt As GridColumn
            ''' <summary>
            ''' Formatted with up to three decimals, like USDSettlementAmtDiff.
            ''' </summary>
            Public Shared Property USDMortgageOriginationAmt As GridColumn
            Public Shared Property CompositeMortgageOriginationExchangeRateDateText As GridColumn
            Public Shared Property USDSettlementAmt As GridColumn
            Public Shared Property CompositeSettlementExchangeRateDateText As GridColumn
            Public Shared Property USDSettlementAmtDiff As GridColumn
            Public Shared Property PostSeparator131405 As GridColumn
            Public Shared Property MortgageLastNegotiatedDate As GridColumn
            ''' <summary>
            ''' The only button column. It is also the last property declared and assigned, right
            ''' before the Grid is built.
            ''' </summary>
            Public Shared Property EditTaxCapitalGainPropertyButton As GridColumn
        End Structure

    End Class

End Namespace
