' Builds the controls and grid column definitions for an editor screen that lists rental
' properties on a tax return; it loads no data and wires no events. The constructor stores the
' given Configuration, then creates the header labels, the Close, Save and Add Rental Property
' buttons, and the yes/no combo box with its label. It then assigns a GridColumn to every shared
' property of Grid_Columns. The Grid is created last and receives the Grid_Columns type itself, so
' it relies on those shared properties already being filled. Because the properties are Shared,
' each new Fields instance replaces the column definitions that every instance sees.
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Main.Screens.TaxReturn_PropertyIncome.Enums
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls

Namespace TaxReturn_PropertyIncome.Editor

    ''' <summary>
    ''' Holds the controls for one screen instance. Only the three header labels are bound to
    ''' IFields members; the buttons, combo box and grid are plain public properties of this class.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Unlike the nullable properties below, this one has a value as soon as the object is
        ''' created, because of its initializer.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4852
        ''' <summary>
        ''' The constructor does not set these nullable properties, so they stay Nothing until
        ''' assigned. That lets a caller tell "not yet known" apart from zero or False. For the
        ''' Boolean? ones, Nothing, True and False are three distinct states.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property HasTaxProperty As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        ''' <summary>
        ''' Set once from the constructor argument. Being ReadOnly, it cannot be reassigned after
        ''' construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        'The Main_Title_Label in the interface will reference this property
        Public Property HeaderPanelTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        'The Main_SubTitle_Label in the interface will reference this property
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        'The Main_UserInfo_Label in the interface will reference this property
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        'The MainCancelButton in the interface will reference this property
        Public Property MainCancelButton As Buttons.Button

        'The MainSaveButton in the interface will reference this property
        Public Property MainSaveButton As Buttons.Button

        'The Main_AddTaxPropertyButton in the interface will reference this property
        Public Property Main_AddTaxPropertyButton As Buttons.Button

        ''' <summary>
        ''' The constructor gives this control Writable design permission, which none of the other
        ''' controls here receive.
        ''' </summary>
        Public Property PropertyIncomeYNAnswerIDComboBox As ComboBoxes.ComboBox

        ''' <summary>
        ''' Caption label for the combo box. It shares the combo box's security group, but no design
        ''' permission is set on it.
        ''' </summary>
        Public Property PropertyIncomeYNAnswerIDComboBox_Label As Labels.Label

        'The Grid control
        Public Property Grid As Grids.Grid

        'This is the structure for the columns of the grid
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The six COLUMN_ properties are created with PermissionType.Hidden and no security
            ''' group. Each one is keyed by its own name through NameOf; for example, this column's
            ''' key is the string "COLUMN_ISVALID".
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            ''' <summary>
            ''' Hidden and keyed by its own property name, like the other COLUMN_ entries.
            ''' </summary>
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            ''' <summary>
            ''' Hidden and keyed by its own property name, like the other COLUMN_ entries.
            ''' </summary>
            Public Shared Property COLUMN_ISDELETED As GridColumn
            ''' <summary>
            ''' Hidden and keyed by its own property name, like the other COLUMN_ entries.
            ''' </summary>
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            ''' <summary>
            ''' This is the only COLUMN_ entry that is given a number (21) and pinned to the left,
            ''' yet it is still created Hidden.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            ''' <summary>
            ''' Hidden and keyed by its own property name, like the other COLUMN_ entries.
            ''' </summary>
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Keyed by TaxProperty_GridList.Fields.TAXPROPERTYID, which is the same constant the
            ''' Grid constructor takes as its third argument. The column is kept Hidden.
            ''' </summary>
            Public Shared Property TaxPropertyID As GridColumn

            ''' <summary>
            ''' A hidden numeric column keyed by a TaxProperty_GridList field, with no caption or
            ''' security group.
            ''' </summary>
            Public Shared Property TaxReturnID As GridColumn

            ''' <summary>
            ''' A hidden numeric column built the same way as TaxReturnID.
            ''' </summary>
            Public Shared Property TrafficLightID As GridColumn

            ''' <summary>
            ''' Captioned "Rental Property" and pinned Left together with the separator that follows
            ''' it, so both stay at the left edge while the other columns scroll.
            ''' </summary>
            Public Shared Property PropertyShortAddress As GridColumn

            ''' <summary>
            ''' Separator columns are keyed by literal strings equal to their property names, not by
            ''' a TaxProperty_GridList field. They carry no security group.
            ''' </summary>
            Public Shared Property PostSeparator116399 As GridColumn

            ''' <summary>
            ''' A read-only text column whose caption is split over two lines by vbCrLf.
            ''' </summary>
            Public Shared Property TSJTypeName As GridColumn

            ''' <summary>
            ''' A read-only text column with a two-line caption. It is shown as a name, not as an
            ''' ID.
            ''' </summary>
            Public Shared Property PropertyExpenseDocYNAnswerID_YNAnswerName As GridColumn

            ''' <summary>
            ''' Built the same way as the document column above, with its own two-line caption.
            ''' </summary>
            Public Shared Property PropertyExpenseYNAnswerID_YNAnswerName As GridColumn

            ''' <summary>
            ''' A separator between the yes/no columns and the currency and amount block.
            ''' </summary>
            Public Shared Property PostSeparator117399 As GridColumn

            ''' <summary>
            ''' The caption is an empty string rather than Nothing. Like the amounts, this column is
            ''' aligned MiddleRight.
            ''' </summary>
            Public Shared Property CurrencyCode As GridColumn

            ''' <summary>
            ''' The local-currency amount columns have no summary. Each row carries its own
            ''' CurrencyCode, so the rows need not share a currency.
            ''' </summary>
            Public Shared Property RentAmt As GridColumn

            ''' <summary>
            ''' A local-currency amount with the same format strings as RentAmt and no summary.
            ''' </summary>
            Public Shared Property OtherIncomeAmt As GridColumn

            ''' <summary>
            ''' A local-currency amount with the same format strings as RentAmt and no summary.
            ''' </summary>
            Public Shared Property PurchasePrice As GridColumn

            ''' <summary>
            ''' A local-currency amount with the same format strings as RentAmt and no summary.
            ''' </summary>
            Public Shared Property CurrentValue As GridColumn

            ''' <summary>
            ''' A local-currency amount with the same format strings as RentAmt and no summary.
            ''' </summary>
            Public Shared Property LandValue As GridColumn

            ''' <summary>
            ''' A separator between the local-currency block and the USD block.
            ''' </summary>
            Public Shared Property PostSeparator116694 As GridColumn

            ''' <summary>
            ''' The five USD amount columns are the only columns created with ColumnSummaryType.Sum.
            ''' Each passes its display format as the summary format too.
            ''' </summary>
            Public Shared Property USDPurchasePrice As GridColumn

            ''' <summary>
            ''' A read-only text column placed between the USD amounts. Its caption is on one line,
            ''' unlike its neighbours.
            ''' </summary>
            Public Shared Property CompositePurchaseExchangeRateDateText As GridColumn

            ''' <summary>
            ''' A USD amount that is summed, like USDPurchasePrice.
            ''' </summary>
            Public Shared Property USDCurrentValue As GridColumn

            ''' <summary>
            ''' A USD amount that is summed, like USDPurchasePrice.
            ''' </summary>
            Public Shared Property USDLandValue As GridColumn

            ''' <summary>
            ''' A read-only text column whose caption is split over two lines.
            ''' </summary>
            Public Shared Property CompositeConvertToRentExchangeRateDateText As GridColumn

            ''' <summary>
            ''' A USD amount that is summed, like USDPurchasePrice.
            ''' </summary>
            Public Shared Property USDRentAmt As GridColumn

            ''' <summary>
            ''' A USD amount that is summed, like USDPurchasePrice.
            ''' </summary>
            Public Shared Property USDOtherIncomeAmt As GridColumn

            ''' <summary>
            ''' A read-only text column with a two-line caption.
            ''' </summary>
            Public Shared Property ExchangeRateText As GridColumn

            ''' <summary>
            ''' Pinned Right, like the Status and edit-button columns after it, so these three stay
            ''' at the right edge.
            ''' </summary>
            Public Shared Property PreSeparator122649 As GridColumn

            ''' <summary>
            ''' The only right-pinned column that holds data.
            ''' </summary>
            Public Shared Property QuestionStatusName As GridColumn

            'Does not display a column in the grid 
            '...just a placeholder in the grid for a grid command button
            Public Shared Property EditTaxPropertyButton As GridColumn

        End Structure

        ''' <summary>
        ''' Every Grid_Columns property must be assigned before the Grid is built at the end.
        ''' Building the grid earlier would hand it a type whose shared properties are still
        ''' Nothing.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Kept for the life of the instance.
            _cfg = configuration

            '---------------------------------------------------------------------------------------------------------------------------------
            '                                                          FIELDS
            '---------------------------------------------------------------------------------------------------------------------------------

            HeaderPanelTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Rental Property and Income"}

            ' Uses size 12 in yellow against the title's size 14 in white. No caption is set here.
            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow}

            ' Named "CancelButton" and captioned "&Close". Unlike Save and Add, it is not a data
            ' action and has no security group.
            MainCancelButton = New Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
                }

            ' Marked as a data action. It is taken out of the default tab order, like Close.
            MainSaveButton = New Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
                }
            ' Save, Add Rental Property, the combo box and its label all use the same "TDO
            ' Submissions" group.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Height 23 matches the combo box, while Close and Save use 29.
            Main_AddTaxPropertyButton = New Buttons.Button With {
                .Caption = "&Add Rental Property",
                .Name = "AddTaxProperty",
                .Height = 23,
                .IsDataAction = True
                }
            ' Same security group as Save.
            Main_AddTaxPropertyButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Its Name is the same as its property name.
            PropertyIncomeYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "PropertyIncomeYNAnswerIDComboBox",
                .Height = 23
                }
            ' Same security group as the other editing controls.
            PropertyIncomeYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Design permission is Writable here; no other control in this class has its design
            ' permission set.
            PropertyIncomeYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Writable

            ' Shows the question text for the combo box.
            PropertyIncomeYNAnswerIDComboBox_Label = New Labels.Label With {
                .Caption = "Rental Property?:"
                }
            ' Same security group as the combo box, so the label and its field are governed
            ' together.
            PropertyIncomeYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            '---------------------------------------------------------------------------------------------------------------------------------
            '                                                          GRID
            '---------------------------------------------------------------------------------------------------------------------------------

            Grid_Columns.COLUMN_ISVALID = New GridColumn(NameOf(Grid_Columns.COLUMN_ISVALID), ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Each hidden column passes the same 25-argument pattern: key, ColumnType.Text, no
            ' caption, PinnedColumnPosition.None, PermissionType.Hidden, four False flags, and
            ' Nothing where visible columns put "TDO Submissions".
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn(NameOf(Grid_Columns.COLUMN_HASCHANGED), ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Same hidden pattern as the other COLUMN_ entries.
            Grid_Columns.COLUMN_ISDELETED = New GridColumn(NameOf(Grid_Columns.COLUMN_ISDELETED), ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Same hidden pattern as the other COLUMN_ entries.
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORFLAG), ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Differs from the other hidden columns only by the number 21 in the fourth position
            ' and by being pinned Left.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORBUTTON), ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Same hidden pattern as the other COLUMN_ entries.
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORTEXT), ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' ColumnType.Numeric, but hidden. Its key matches the grid's key field passed at the
            ' end of the constructor.
            Grid_Columns.TaxPropertyID = New GridColumn(TaxProperty_GridList.Fields.TAXPROPERTYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A hidden numeric column built like TaxPropertyID.
            Grid_Columns.TaxReturnID = New GridColumn(TaxProperty_GridList.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A hidden numeric column built like TaxPropertyID.
            Grid_Columns.TrafficLightID = New GridColumn(TaxProperty_GridList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The visible text columns put a number in the eleventh position (129 here) and leave
            ' the fourth empty. The numeric columns do the reverse, passing 90 in the fourth and
            ' Nothing in the eleventh.
            Grid_Columns.PropertyShortAddress = New GridColumn(TaxProperty_GridList.Fields.PROPERTYSHORTADDRESS, ColumnType.Text, "Rental Property", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly,
                                                               False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Pinned Left with the number 5, so it stays beside the address column.
            Grid_Columns.PostSeparator116399 = New GridColumn("PostSeparator116399", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly,
                                                              False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                              ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' vbCrLf splits the header into "Property" and "Owned By" on two lines. The
            ' eleventh-position value is 25.
            Grid_Columns.TSJTypeName = New GridColumn(TaxProperty_GridList.Fields.TSJTYPENAME, ColumnType.Text, "Property" & vbCrLf & "Owned By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                      False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A two-line header. The eleventh-position value is 15, the same as the next column.
            Grid_Columns.PropertyExpenseDocYNAnswerID_YNAnswerName = New GridColumn(TaxProperty_GridList.Fields.PROPERTYEXPENSEDOCYNANSWERID_YNANSWERNAME, ColumnType.Text, "Document" & vbCrLf & "To Be Uploaded", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                                                    False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                    ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A two-line header with 15 in the eleventh position.
            Grid_Columns.PropertyExpenseYNAnswerID_YNAnswerName = New GridColumn(TaxProperty_GridList.Fields.PROPERTYEXPENSEYNANSWERID_YNANSWERNAME, ColumnType.Text, "Rental" & vbCrLf & "Expenses ?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                                                 False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Not pinned, unlike the first separator.
            Grid_Columns.PostSeparator117399 = New GridColumn("PostSeparator117399", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                              False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                              ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The eleventh-position value is 3. The column is aligned MiddleRight, like the
            ' amounts that follow.
            Grid_Columns.CurrencyCode = New GridColumn(TaxProperty_GridList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                       False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The custom pattern groups digits by thousands and always shows two decimals, so
            ' 1234567.5 appears as 1,234,567.50 and 0 as 0.00. "n2" is the standard .NET numeric
            ' format with two decimals.
            Grid_Columns.RentAmt = New GridColumn(TaxProperty_GridList.Fields.RENTAMT, ColumnType.Numeric, "Rental Income", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                  False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                  ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' Same formats as RentAmt: 2500 shows as 2,500.00.
            Grid_Columns.OtherIncomeAmt = New GridColumn(TaxProperty_GridList.Fields.OTHERINCOMEAMT, ColumnType.Numeric, "Other Income", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                         False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' Same formats as RentAmt. There is no summary because rows can differ in currency.
            Grid_Columns.PurchasePrice = New GridColumn(TaxProperty_GridList.Fields.PURCHASEPRICE, ColumnType.Numeric, "Purchase Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                        False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' Same formats as RentAmt, with no summary.
            Grid_Columns.CurrentValue = New GridColumn(TaxProperty_GridList.Fields.CURRENTVALUE, ColumnType.Numeric, "Current Value", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                       False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' Same formats as RentAmt, with no summary.
            Grid_Columns.LandValue = New GridColumn(TaxProperty_GridList.Fields.LANDVALUE, ColumnType.Numeric, "Land Value", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                    False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                    ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' Separates the local-currency amounts from the USD amounts.
            Grid_Columns.PostSeparator116694 = New GridColumn("PostSeparator116694", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                              False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                              ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Sum makes the grid total this column with the same pattern. For example, rows of
            ' 1000 and 2500.5 give a total of 3,500.50.
            Grid_Columns.USDPurchasePrice = New GridColumn(TaxProperty_GridList.Fields.USDPURCHASEPRICE, ColumnType.Numeric, "USD" & vbCrLf & "Purchase Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                           False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing,
                                                           ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' A text column with 75 in the eleventh position, placed between the USD amounts.
            Grid_Columns.CompositePurchaseExchangeRateDateText = New GridColumn(TaxProperty_GridList.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT, ColumnType.Text, "Purchase Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                                                False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A summed USD column with the same formats as USDPurchasePrice.
            Grid_Columns.USDCurrentValue = New GridColumn(TaxProperty_GridList.Fields.USDCURRENTVALUE, ColumnType.Numeric, "USD" & vbCrLf & "Current Value", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                          False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing,
                                                          ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' A summed USD column with the same formats as USDPurchasePrice.
            Grid_Columns.USDLandValue = New GridColumn(TaxProperty_GridList.Fields.USDLANDVALUE, ColumnType.Numeric, "USD" & vbCrLf & "Land Value", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                       False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing,
                                                       ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' A two-line header with 75 in the eleventh position, like the purchase rate column.
            Grid_Columns.CompositeConvertToRentExchangeRateDateText = New GridColumn(TaxProperty_GridList.Fields.COMPOSITECONVERTTORENTEXCHANGERATEDATETEXT, ColumnType.Text, "Conversion to Rent" & vbCrLf & "Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                                                     False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A summed USD column with the same formats as USDPurchasePrice.
            Grid_Columns.USDRentAmt = New GridColumn(TaxProperty_GridList.Fields.USDRENTAMT, ColumnType.Numeric, "USD" & vbCrLf & "Rental Income", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                     False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing,
                                                     ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' A summed USD column with the same formats as USDPurchasePrice.
            Grid_Columns.USDOtherIncomeAmt = New GridColumn(TaxProperty_GridList.Fields.USDOTHERINCOMEAMT, ColumnType.Numeric, "USD" & vbCrLf & " Other Income", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                            False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing,
                                                            ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' A text column with 79 in the eleventh position.
            Grid_Columns.ExchangeRateText = New GridColumn(TaxProperty_GridList.Fields.EXCHANGERATETEXT, ColumnType.Text, "Income Exchange" & vbCrLf & "Rate", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                           False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The first of the three right-pinned columns.
            Grid_Columns.PreSeparator122649 = New GridColumn("PreSeparator122649", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Pinned Right with 20 in the eleventh position.
            Grid_Columns.QuestionStatusName = New GridColumn(TaxProperty_GridList.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly,
                                                             False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The only column that is Writable and has True in the seventh position. Its key
            ' "GRID_EDITTAXPROPERTYBUTTON" differs from the property name, so any lookup by key
            ' must use that literal.
            Grid_Columns.EditTaxPropertyButton = New GridColumn("GRID_EDITTAXPROPERTYBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Writable,
                                                                True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Takes the Grid_Columns type instead of a list of columns, keys rows by
            ' TAXPROPERTYID, and is Writable under the same "TDO Submissions" group as the editing
            ' controls.
            Grid = New Grids.Grid("Grid",
                                  GetType(Grid_Columns),
                                  TaxProperty_GridList.Fields.TAXPROPERTYID,
                                  PermissionType.Writable,
                                  False, False, True, False, False, False,
                                  "TDO Submissions",
                                  False, Nothing, Nothing, Nothing, False, True)
        End Sub
    End Class

End Namespace
