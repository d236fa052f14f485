' Builds the controls for an editor screen that lists a tax return's non-US, non-property capital
' gain rows in a grid. The constructor creates the header labels, the Save, Close and Add buttons,
' and a yes/no combo box with its label, mostly tied to the "TDO Submissions" security group. It
' then assigns every shared column in Grid_Columns before it constructs the Grid, passing it the
' Grid_Columns type and the TaxCapitalGainID field as the row key. The nullable state properties
' such as ClientID, TaxReturnID and the Boolean flags start as Nothing and are not set in this
' class.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturn_NonUSCapitalGainNonProperty.Editor
    ''' <summary>
    ''' Implementing IFields is what requires the three header label properties below, each mapped
    ''' to its interface member by an Implements clause.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields


        ''' <summary>
        ''' Set once from the constructor argument and read-only afterwards, so the configuration
        ''' cannot be swapped for the life of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Top Panel Controls"

        Public Property HeaderPanelTitleLabel As Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor creates the title and subtitle labels but not this one, so it stays
        ''' Nothing until something outside this class assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel


#End Region ' Top Panel Controls


        ''' <summary>
        ''' A nullable screen identifier with a fixed default rather than Nothing; callers can
        ''' overwrite it or clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4859

        Public Property MainSaveButton As Buttons.Button

        Public Property MainCancelButton As Buttons.Button

        ''' <summary>
        ''' Created with a smaller height (23) than the Save and Close buttons (29), and is marked
        ''' as a data action like Save.
        ''' </summary>
        Public Property Main_AddTaxCapitalGainButton As Buttons.Button

        ''' <summary>
        ''' Nothing here means no client has been set yet, which is distinct from any real
        ''' identifier.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing

        ''' <summary>
        ''' These are tri-state flags: Nothing means not yet determined, so code that reads them
        ''' must not treat Nothing as False.
        ''' </summary>
        Public Property HasTaxCapitalGain As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing

        Public Property TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' Also nullable, so an unknown final status stays distinguishable from a known non-final
        ''' one.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        Public Property NonUSCapitalGainNonPropertyYNAnswerIDComboBox_Label As Labels.Label

        Public Property NonUSCapitalGainNonPropertyYNAnswerIDComboBox As ComboBoxes.ComboBox

        ''' <summary>
        ''' Stays Nothing until the end of the constructor, because it can only be built after all
        ''' the Grid_Columns entries exist.
        ''' </summary>
        Public Property Grid As Grids.Grid

        ''' <summary>
        ''' The order of steps matters: the Grid receives only the Grid_Columns type, so every
        ''' shared column property is filled first and is already populated when the Grid is
        ''' created.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The subtitle gets a font and colour but no caption here, so it shows nothing until
            ' its Caption is set.
            HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Non-US Capital Gains (Non-Property)"}
            HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

            ' The ampersand in "&Close" makes Alt+C the WinForms access key; DefaultTabStop False
            ' keeps it out of the default tab order, and Save does the same.
            MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Placing Save in the "TDO Submissions" security group ties its availability to that
            ' group's permissions, as with the Add button, the combo box and most visible columns.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            Main_AddTaxCapitalGainButton = New Buttons.Button With {.Caption = "&Add Capital Gain", .Name = "AddTaxCapitalGain", .Height = 23, .IsDataAction = True}
            Main_AddTaxCapitalGainButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The ampersand convention does not apply here; the combo box is identified by its
            ' Name, and it uses the same 23 height as the Add button.
            NonUSCapitalGainNonPropertyYNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "NonUSCapitalGainNonPropertyYNAnswerIDComboBox", .Height = 23}
            NonUSCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Only the combo box is given an explicit design-time Edit permission; its label
            ' shares the security group but gets no permission type here.
            NonUSCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

            NonUSCapitalGainNonPropertyYNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Non-US Capital Gains (Non-Property)?:"}
            NonUSCapitalGainNonPropertyYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The six COLUMN_* entries are Text columns with Hidden permission and no caption, so
            ' they hold per-row status without being shown as data.
            Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other five hidden status columns, the error button column sets width 21
            ' and pins to the left, so it keeps a fixed place if it is revealed.
            Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A hidden numeric column whose field name matches the key passed to the Grid at the
            ' end of the constructor, so each row carries its own identifier.
            Grid_Columns.TaxCapitalGainID = New Grids.GridColumn(TaxCapitalGain_List.Fields.TAXCAPITALGAINID, Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New Grids.GridColumn(TaxCapitalGain_List.Fields.TAXRETURNID, Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ShareName leaves the width slot Nothing and passes 100 further along, where the
            ' numeric columns pass Nothing; the two positional arguments are separate.
            Grid_Columns.ShareName = New Grids.GridColumn(TaxCapitalGain_List.Fields.SHARENAME, Grids.ColumnType.Text, "Stock Name", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The custom format shows up to three decimals with group separators, so 1234.5
            ' displays as "1,234.5" and 10 as "10"; "g3" is the matching second format string.
            Grid_Columns.ShareQty = New Grids.GridColumn(TaxCapitalGain_List.Fields.SHAREQTY, Grids.ColumnType.Numeric, "No of Stocks", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The vbCrLf splits the header over two lines, "Capital Gain" above "Recipient", and
            ' the price headers below do the same.
            Grid_Columns.TSJTypeName = New Grids.GridColumn(TaxCapitalGain_List.Fields.TSJTYPENAME, Grids.ColumnType.Text, "Capital Gain" & vbCrLf & "Recipient", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The date is typed as Text but given the "dd MMM yyyy" pattern in both format slots:
            ' a two-digit day, an abbreviated month name and a four-digit year.
            Grid_Columns.PurchaseDate = New Grids.GridColumn(TaxCapitalGain_List.Fields.PURCHASEDATE, Grids.ColumnType.Text, "Purchase Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.SaleDate = New Grids.GridColumn(TaxCapitalGain_List.Fields.SALEDATE, Grids.ColumnType.Text, "Sale Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.CountryName = New Grids.GridColumn(TaxCapitalGain_List.Fields.COUNTRYNAME, Grids.ColumnType.Text, "Country", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A five-wide Separator column with no field or caption that visually splits the
            ' descriptive columns from the currency and price group.
            Grid_Columns.PostSeparator116459 = New Grids.GridColumn("PostSeparator116459", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' An empty header and right alignment make the currency code sit as an unlabelled
            ' prefix beside the price column that follows it.
            Grid_Columns.CurrencyCode = New Grids.GridColumn(TaxCapitalGain_List.Fields.CURRENCYCODE, Grids.ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The "n2" and custom formats show two fixed decimals, so 1234.5 displays as
            ' "1,234.50".
            Grid_Columns.PurchasePrice = New Grids.GridColumn(TaxCapitalGain_List.Fields.PURCHASEPRICE, Grids.ColumnType.Numeric, "Total" & vbCrLf & "Purchase Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The Sum summary totals this column over the rows, using the same two-decimal format:
            ' rows of 100.25 and 200.5 give a footer of "300.75".
            Grid_Columns.USDPurchasePrice = New Grids.GridColumn(TaxCapitalGain_List.Fields.USDPURCHASEPRICE, Grids.ColumnType.Numeric, "USD" & vbCrLf & "Purchase Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            Grid_Columns.CompositePurchaseExchangeRateDateText = New Grids.GridColumn(TaxCapitalGain_List.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT, Grids.ColumnType.Text, "Purchase Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A second five-wide separator that ends the purchase group before the sale group,
            ' which repeats the price, USD and exchange-rate layout.
            Grid_Columns.PostSeparator131351 = New Grids.GridColumn("PostSeparator131351", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalePrice = New Grids.GridColumn(TaxCapitalGain_List.Fields.SALEPRICE, Grids.ColumnType.Numeric, "Total" & vbCrLf & "Sale Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The sale side also sums only the USD column, so the purchase and sale totals are
            ' both in one currency while the local-currency columns show no total.
            Grid_Columns.USDSalePrice = New Grids.GridColumn(TaxCapitalGain_List.Fields.USDSALEPRICE, Grids.ColumnType.Numeric, "USD" & vbCrLf & "Sale Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            Grid_Columns.CompositeSaleExchangeRateDateText = New Grids.GridColumn(TaxCapitalGain_List.Fields.COMPOSITESALEEXCHANGERATEDATETEXT, Grids.ColumnType.Text, "Sale Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The only Button column: pinned right at width 29 with Edit permission and True in
            ' the seventh argument, where every other column passes False. Its name is a literal,
            ' not a list field.
            Grid_Columns.EditTaxCapitalGainButton = New Grids.GridColumn("GRID_EDITTAXCAPITALGAINBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Grid is given the column container's type, the TaxCapitalGainID field as its key
            ' and Edit permission under "TDO Submissions"; the columns above must already be set
            ' when this line runs.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns), TaxCapitalGain_List.Fields.TAXCAPITALGAINID, PermissionType.Edit, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

        ''' <summary>
        ''' Friend limits access to this assembly. All the members are Shared, so one set of column
        ''' objects exists per process, and each new Fields instance replaces the columns that any
        ''' earlier instance assigned.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The status columns are declared first, matching the order the constructor assigns
            ''' them.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

            ''' <summary>
            ''' The data columns follow the order the constructor assigns them, which matches the
            ''' left-to-right layout from the identifiers through the sale exchange rate.
            ''' </summary>
            Public Shared Property TaxCapitalGainID As Grids.GridColumn
            Public Shared Property TaxReturnID As Grids.GridColumn
            Public Shared Property ShareName As Grids.GridColumn
            Public Shared Property ShareQty As Grids.GridColumn
            Public Shared Property TSJTypeName As Grids.GridColumn
            Public Shared Property PurchaseDate As Grids.GridColumn
            Public Shared Property SaleDate As Grids.GridColumn
            Public Shared Property CountryName As Grids.GridColumn
            Public Shared Property PostSeparator116459 As Grids.GridColumn
            Public Shared Property CurrencyCode As Grids.GridColumn
            Public Shared Property PurchasePrice As Grids.GridColumn
            Public Shared Property USDPurchasePrice As Grids.GridColumn
            Public Shared Property CompositePurchaseExchangeRateDateText As Grids.GridColumn
            Public Shared Property PostSeparator131351 As Grids.GridColumn
            Public Shared Property SalePrice As Grids.GridColumn
            Public Shared Property USDSalePrice As Grids.GridColumn
            Public Shared Property CompositeSaleExchangeRateDateText As Grids.GridColumn

            ''' <summary>
            ''' Declared last, in line with its right-pinned position as the row's edit button.
            ''' </summary>
            Public Shared Property EditTaxCapitalGainButton As Grids.GridColumn


        End Structure

    End Class

End Namespace
