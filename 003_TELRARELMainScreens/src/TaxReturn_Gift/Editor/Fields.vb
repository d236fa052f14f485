' Builds the controls for a screen that records gifts and inheritances on a tax return, and
' exposes them with a few nullable state values as properties for other code to lay out, fill and
' read. The constructor does all the building: header labels, Save and Close buttons, three yes/no
' combo boxes with captions, three add buttons and three grids. Each grid is created only after
' the Shared column definitions in its nested structure have been assigned. Almost every control
' created here is given the "TDO Submissions" security group, through ControlPermissions or as a
' constructor argument; the two header labels and the Close button are not. The plain state
' properties for client, return and status start as Nothing and are set by code outside this
' class.
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.Grids


Namespace TaxReturn_Gift.Editor
''' <summary>
''' Implements IFields, but only the three header label properties carry Implements clauses, so
''' every other member is reachable only through the Fields type itself and not through the
''' interface.
''' </summary>
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields


#Region "Code"


  ''' <summary>
  ''' Configuration handed to the constructor. Being ReadOnly, it can be assigned only there and
  ''' cannot be swapped for another object later in the instance's life.
  ''' </summary>
  Private ReadOnly _cfg As Configuration


  ''' <summary>
  ''' Everything is created eagerly, so a Fields object is fully populated once this returns, except
  ''' HeaderPanelUserInfoLabel. Order matters only around the grids: each grid's column properties
  ''' are assigned before its Grid is built from GetType of that structure, so the Grid is handed a
  ''' type whose Shared columns are already set.
  ''' </summary>
  Public Sub New(configuration As Configuration)

    _cfg = configuration

    ' The title gets fixed text in white at size 14. The subtitle below gets only a yellow size-12
    ' font and no caption, so its text stays at the Label's default until other code sets it.
    ' Neither header label is given a security group.
    HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Gifts & Inheritance"}
    HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

    ' Close has no IsDataAction flag and no security group, unlike Save, and it is named
    ' "CancelButton". Both main buttons set DefaultTabStop to False and use height 29, taller than
    ' the 23 used by the add buttons and combo boxes.
    MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

    ' Save carries the same two settings as the three add buttons: IsDataAction True and the "TDO
    ' Submissions" group set on the next line. Keep new data-changing buttons in step with this
    ' pair.
    MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' The & in each caption marks the access-key letter by the WinForms convention. The letters D,
    ' A and E here, together with C on Close and S on Save, are all different, so a new caption
    ' must pick a letter not already used. The Name values of the three add buttons are distinct
    ' strings, so lookups by Name can tell them apart.
    Main_AddTaxGift_FromCorpButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "A&dd Gift From Foreign Entity", .Name = "AddTaxGift_FromCorp", .Height = 23, .IsDataAction = True}
    Main_AddTaxGift_FromCorpButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    Main_AddTaxGift_FromPersonButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add Gift or Inheritance", .Name = "AddTaxGift_FromPerson", .Height = 23, .IsDataAction = True}
    Main_AddTaxGift_FromPersonButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    Main_AddTaxGift_ToPersonButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Add Gift Mad&e", .Name = "AddTaxGift_ToPerson", .Height = 23, .IsDataAction = True}
    Main_AddTaxGift_ToPersonButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' Each yes/no combo box is named after its property and gets DesignPermissionType Write on top
    ' of the security group. Its caption label gets only the group. The same three-step pattern
    ' repeats for the corporate and personal combo boxes below.
    GivenGiftYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "GivenGiftYNAnswerIDComboBox", .Height = 23}
    GivenGiftYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    GivenGiftYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
    GivenGiftYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Gifts Made?:"}
    GivenGiftYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    ReceivedCorporateGiftYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ReceivedCorporateGiftYNAnswerIDComboBox", .Height = 23}
    ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
    ' The two "received" captions separate corporate senders from personal ones, mirroring the
    ' split between the first two grids. "Gifts Made?" pairs with the third grid.
    ReceivedCorporateGiftYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Gifts Received from non-US Corporation?:"}
    ReceivedCorporateGiftYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    ReceivedGiftYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ReceivedGiftYNAnswerIDComboBox", .Height = 23}
    ReceivedGiftYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ReceivedGiftYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
    ReceivedGiftYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Gifts Received from non-US Person?:"}
    ReceivedGiftYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' Each grid opens with six status columns that are ReadOnly, have no caption, use
    ' PermissionType.None and get no security group. Only COLUMN_ERRORBUTTON is given a width, 21,
    ' and is pinned Left, so it stays in view while the grid scrolls sideways.
    TaxGift_FromCorpGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromCorpGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromCorpGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromCorpGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromCorpGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.ReadOnly, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromCorpGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The identifier columns are HiddenText and take their names from the list's field constants
    ' rather than literal strings. TAXGIFTID is the same value later passed to the Grid
    ' constructor as its third argument.
    TaxGift_FromCorpGrid_Columns.TaxGiftID = New GridColumn(TaxGift_FromCorpList.Fields.TAXGIFTID, ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromCorpGrid_Columns.TaxReturnID = New GridColumn(TaxGift_FromCorpList.Fields.TAXRETURNID, ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Visible data columns use Read permission and the "TDO Submissions" group. The number in the
    ' eleventh slot varies by column: 255 for free text, 25 for TSJTypeName, 75 for the
    ' exchange-rate text and 3 for the currency code.
    TaxGift_FromCorpGrid_Columns.GiftToFromText = New GridColumn(TaxGift_FromCorpList.Fields.GIFTTOFROMTEXT, ColumnType.ReadOnly, "From Corporation", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromCorpGrid_Columns.TSJTypeName = New GridColumn(TaxGift_FromCorpList.Fields.TSJTYPENAME, ColumnType.ReadOnly, "Gift Relates To", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' GiftDate is the only centred column. It passes the .NET custom pattern "dd MMM yyyy" in both
    ' format slots: a two-digit day, an abbreviated month name and a four-digit year, with a fixed
    ' width of 90.
    TaxGift_FromCorpGrid_Columns.GiftDate = New GridColumn(TaxGift_FromCorpList.Fields.GIFTDATE, ColumnType.ReadOnly, "Gift Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
    TaxGift_FromCorpGrid_Columns.GiftDesc = New GridColumn(TaxGift_FromCorpList.Fields.GIFTDESC, ColumnType.ReadOnly, "Gift Description", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromCorpGrid_Columns.GiftReasonText = New GridColumn(TaxGift_FromCorpList.Fields.GIFTREASONTEXT, ColumnType.ReadOnly, "Reason for Gift", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The separator is a width-5 column with no caption. Its name and the matching structure
    ' property both carry a number that differs per grid (116543, 117445, 117458), so renaming one
    ' requires renaming the other.
    TaxGift_FromCorpGrid_Columns.PostSeparator116543 = New GridColumn("PostSeparator116543", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' CurrencyCode has an empty caption and right alignment and sits just before the amounts. A
    ' row therefore reads as a code followed by its amount, for example "EUR" then "1,500.00". The
    ' 3 in the length slot is the size of a code such as USD.
    TaxGift_FromCorpGrid_Columns.CurrencyCode = New GridColumn(TaxGift_FromCorpList.Fields.CURRENCYCODE, ColumnType.ReadOnly, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' GiftAmt has no summary. Rows can carry different currency codes, so a total of this column
    ' would add unlike amounts. Both format slots give two decimals with group separators: under
    ' the custom pattern 1234567.5 shows as "1,234,567.50", and "n2" gives the same in a culture
    ' with comma groups and a dot decimal.
    TaxGift_FromCorpGrid_Columns.GiftAmt = New GridColumn(TaxGift_FromCorpList.Fields.GIFTAMT, ColumnType.HiddenText, "Gift Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    ' USDGiftAmt is the only column in each grid with ColumnSummaryType.Sum, and its summary uses
    ' the same numeric pattern. Rows of 100, 250.5 and 49.5 total 400, shown as "400.00". The
    ' vbCrLf splits the header into "USD" over "Gift Amt".
    TaxGift_FromCorpGrid_Columns.USDGiftAmt = New GridColumn(TaxGift_FromCorpList.Fields.USDGIFTAMT, ColumnType.HiddenText, "USD" & vbCrLf & "Gift Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    TaxGift_FromCorpGrid_Columns.CompositeExchangeRateDateText = New GridColumn(TaxGift_FromCorpList.Fields.COMPOSITEEXCHANGERATEDATETEXT, ColumnType.ReadOnly, "Exchange Rate (Daily)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The edit column is a Button column captioned ">>", 29 wide and pinned Right. It is the only
    ' column with Write permission and True in the seventh slot. Its name is prefixed with the
    ' grid name, so the three grids' edit columns never share a name.
    TaxGift_FromCorpGrid_Columns.EditTaxGift_FromCorpButton = New GridColumn("TAXGIFT_FROMCORPGRID_EDITTAXGIFT_FROMCORPBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Write, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Built last, once every TaxGift_FromCorpGrid_Columns property is set. It receives the
    ' structure's Type, the TAXGIFTID field, Write permission, the security group and a fixed run
    ' of flags ending in True. The other two grids are built with identical arguments apart from
    ' the name, structure and list fields.
    TaxGift_FromCorpGrid = New RalnoRo.WinForms.Controls.Grids.Grid("TaxGift_FromCorpGrid", GetType(TaxGift_FromCorpGrid_Columns), TaxGift_FromCorpList.Fields.TAXGIFTID, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

    ' Same status columns as the corporate grid, but assigned into this grid's own structure.
    ' Because the properties are Shared, the assigned objects belong to the structure type, so a
    ' later Fields instance overwrites what an earlier one stored.
    TaxGift_FromPersonGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.ReadOnly, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.TaxGiftID = New GridColumn(TaxGift_FromPersonList.Fields.TAXGIFTID, ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.TaxReturnID = New GridColumn(TaxGift_FromPersonList.Fields.TAXRETURNID, ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The person grid differs from the corporate one in this caption, "From Person", and in the
    ' extra CompositeRelationshipText column between GiftDesc and GiftReasonText. Every other
    ' column repeats the corporate settings against TaxGift_FromPersonList fields.
    TaxGift_FromPersonGrid_Columns.GiftToFromText = New GridColumn(TaxGift_FromPersonList.Fields.GIFTTOFROMTEXT, ColumnType.ReadOnly, "From Person", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.TSJTypeName = New GridColumn(TaxGift_FromPersonList.Fields.TSJTYPENAME, ColumnType.ReadOnly, "Gift Relates To", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.GiftDate = New GridColumn(TaxGift_FromPersonList.Fields.GIFTDATE, ColumnType.ReadOnly, "Gift Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
    TaxGift_FromPersonGrid_Columns.GiftDesc = New GridColumn(TaxGift_FromPersonList.Fields.GIFTDESC, ColumnType.ReadOnly, "Gift Description", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The relationship text column exists only in the two person grids. It is read-only with 255
    ' in the length slot, like the other free-text columns.
    TaxGift_FromPersonGrid_Columns.CompositeRelationshipText = New GridColumn(TaxGift_FromPersonList.Fields.COMPOSITERELATIONSHIPTEXT, ColumnType.ReadOnly, "Relationship", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.GiftReasonText = New GridColumn(TaxGift_FromPersonList.Fields.GIFTREASONTEXT, ColumnType.ReadOnly, "Reason for Gift", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.PostSeparator117445 = New GridColumn("PostSeparator117445", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.CurrencyCode = New GridColumn(TaxGift_FromPersonList.Fields.CURRENCYCODE, ColumnType.ReadOnly, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_FromPersonGrid_Columns.GiftAmt = New GridColumn(TaxGift_FromPersonList.Fields.GIFTAMT, ColumnType.HiddenText, "Gift Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    TaxGift_FromPersonGrid_Columns.USDGiftAmt = New GridColumn(TaxGift_FromPersonList.Fields.USDGIFTAMT, ColumnType.HiddenText, "USD" & vbCrLf & "Gift Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    TaxGift_FromPersonGrid_Columns.CompositeExchangeRateDateText = New GridColumn(TaxGift_FromPersonList.Fields.COMPOSITEEXCHANGERATEDATETEXT, ColumnType.ReadOnly, "Exchange Rate (Daily)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Named with this grid's prefix, so it stays distinct from the corporate and to-person edit
    ' columns even though caption, width and pinning are the same.
    TaxGift_FromPersonGrid_Columns.EditTaxGift_FromPersonButton = New GridColumn("TAXGIFT_FROMPERSONGRID_EDITTAXGIFT_FROMPERSONBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Write, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Built after the person column structure is complete, with the same flags as the corporate
    ' grid; the key is the TAXGIFTID of TaxGift_FromPersonList.
    TaxGift_FromPersonGrid = New RalnoRo.WinForms.Controls.Grids.Grid("TaxGift_FromPersonGrid", GetType(TaxGift_FromPersonGrid_Columns), TaxGift_FromPersonList.Fields.TAXGIFTID, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

    ' The to-person grid mirrors the from-person grid column for column. Only the GiftToFromText
    ' caption "To Person", the separator number, the edit column name and the TaxGift_ToPersonList
    ' field constants differ.
    TaxGift_ToPersonGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.ReadOnly, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.TaxGiftID = New GridColumn(TaxGift_ToPersonList.Fields.TAXGIFTID, ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.TaxReturnID = New GridColumn(TaxGift_ToPersonList.Fields.TAXRETURNID, ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' "To Person" is the only caption that distinguishes gifts made from gifts received in the
    ' person grids. The remaining headers are shared word for word.
    TaxGift_ToPersonGrid_Columns.GiftToFromText = New GridColumn(TaxGift_ToPersonList.Fields.GIFTTOFROMTEXT, ColumnType.ReadOnly, "To Person", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.TSJTypeName = New GridColumn(TaxGift_ToPersonList.Fields.TSJTYPENAME, ColumnType.ReadOnly, "Gift Relates To", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.GiftDate = New GridColumn(TaxGift_ToPersonList.Fields.GIFTDATE, ColumnType.ReadOnly, "Gift Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
    TaxGift_ToPersonGrid_Columns.GiftDesc = New GridColumn(TaxGift_ToPersonList.Fields.GIFTDESC, ColumnType.ReadOnly, "Gift Description", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.CompositeRelationshipText = New GridColumn(TaxGift_ToPersonList.Fields.COMPOSITERELATIONSHIPTEXT, ColumnType.ReadOnly, "Relationship", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.GiftReasonText = New GridColumn(TaxGift_ToPersonList.Fields.GIFTREASONTEXT, ColumnType.ReadOnly, "Reason for Gift", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.PostSeparator117458 = New GridColumn("PostSeparator117458", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.CurrencyCode = New GridColumn(TaxGift_ToPersonList.Fields.CURRENCYCODE, ColumnType.ReadOnly, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.GiftAmt = New GridColumn(TaxGift_ToPersonList.Fields.GIFTAMT, ColumnType.HiddenText, "Gift Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    TaxGift_ToPersonGrid_Columns.USDGiftAmt = New GridColumn(TaxGift_ToPersonList.Fields.USDGIFTAMT, ColumnType.HiddenText, "USD" & vbCrLf & "Gift Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    TaxGift_ToPersonGrid_Columns.CompositeExchangeRateDateText = New GridColumn(TaxGift_ToPersonList.Fields.COMPOSITEEXCHANGERATEDATETEXT, ColumnType.ReadOnly, "Exchange Rate (Daily)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    TaxGift_ToPersonGrid_Columns.EditTaxGift_ToPersonButton = New GridColumn("TAXGIFT_TOPERSONGRID_EDITTAXGIFT_TOPERSONBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Write, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The last statement of the constructor. After it, all three grids and their Shared column
    ' definitions exist, and only HeaderPanelUserInfoLabel is left unset.
    TaxGift_ToPersonGrid = New RalnoRo.WinForms.Controls.Grids.Grid("TaxGift_ToPersonGrid", GetType(TaxGift_ToPersonGrid_Columns), TaxGift_ToPersonList.Fields.TAXGIFTID, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

  End Sub


#End Region

#Region "Main-TabPage Fields:"

  ''' <summary>
  ''' Set in the constructor with a fixed caption. The property stays writable, so other code may
  ''' replace the label object after construction.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

  ''' <summary>
  ''' Not created in the constructor, so it remains Nothing until other code assigns a label;
  ''' anything reading it through IFields must allow for that.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

  ''' <summary>
  ''' Nullable screen identifier with a fixed default. Being Integer?, it can be set to Nothing, so
  ''' code that reads it must handle the missing case.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4877

  ''' <summary>
  ''' Unlike the header labels, the Save and Close buttons are not part of IFields, and both are
  ''' assigned in the constructor.
  ''' </summary>
  Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

  Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button


#End Region




#Region "Tax Return Aspects Gifts:"

  ''' <summary>
  ''' ClientID starts as Nothing and nothing in this class sets it, so it holds a value only after
  ''' outside code assigns one.
  ''' </summary>
  Public Property ClientID As Integer? = Nothing

  ''' <summary>
  ''' One Has flag per grid: corporate, from person and to person. As Boolean?, each has three
  ''' states; in a VB If condition a Nothing value behaves as False, so an unset flag takes the same
  ''' branch as an explicit False.
  ''' </summary>
  Public Property HasTaxGift_FromCorp As Boolean? = Nothing

  Public Property HasTaxGift_FromPerson As Boolean? = Nothing

  Public Property HasTaxGift_ToPerson As Boolean? = Nothing

  ''' <summary>
  ''' The name is negative: True states the not-valid condition. A check for a valid value must
  ''' therefore test for False, and Nothing matches neither.
  ''' </summary>
  Public Property IsNotValidNationality As Boolean? = Nothing


#End Region


#Region "Tax Return Fields:"

  ''' <summary>
  ''' Shares its name with the hidden TaxReturnID column in each grid, but nothing here copies the
  ''' value into the grids; any link between them is made by code outside this class.
  ''' </summary>
  Public Property TaxReturnID As Integer? = Nothing

  ''' <summary>
  ''' Starts as Nothing like the other flags. An If on this property skips its branch until a True
  ''' value is assigned, so an unset status is never treated as final by such a check.
  ''' </summary>
  Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing


#End Region


#Region "Tax Return Gift Fields:"

  ''' <summary>
  ''' Each combo box has a separate caption label named after it with a "_Label" suffix. Both
  ''' objects are created in the constructor and both are tied to the same security group.
  ''' </summary>
  Public Property GivenGiftYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property GivenGiftYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox


  Public Property ReceivedCorporateGiftYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  ''' <summary>
  ''' The corporate combo box sits between the given and received-from-person pairs in this region;
  ''' its settings match the other two exactly.
  ''' </summary>
  Public Property ReceivedCorporateGiftYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox


  Public Property ReceivedGiftYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property ReceivedGiftYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox


#End Region


#Region "Tax Gift From Foreign Corporation Grid Fields:"

  ''' <summary>
  ''' Adds to the corporate grid below. It is created in the constructor with IsDataAction and the
  ''' security group, like the other add buttons.
  ''' </summary>
  Public Property Main_AddTaxGift_FromCorpButton As RalnoRo.WinForms.Controls.Buttons.Button

  Public Property TaxGift_FromCorpGrid As RalnoRo.WinForms.Controls.Grids.Grid

  ''' <summary>
  ''' A Friend structure holding only Shared properties. It is never instantiated here; its Type is
  ''' passed to the Grid constructor. The properties are declared in the same order in which the
  ''' constructor assigns them, so keep both lists aligned when adding a column.
  ''' </summary>
  Friend Structure TaxGift_FromCorpGrid_Columns

    ''' <summary>
    ''' Status columns with no caption and PermissionType.None, assigned first in the constructor
    ''' for every grid.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn

    ''' <summary>
    ''' ERRORBUTTON is the left-pinned, width-21 column. ERRORTEXT carries no width and no pinning.
    ''' </summary>
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn


    ''' <summary>
    ''' Both are HiddenText; TaxGiftID's field is also the key argument given to the Grid.
    ''' </summary>
    Public Shared Property TaxGiftID As GridColumn
    Public Shared Property TaxReturnID As GridColumn

    ''' <summary>
    ''' Captioned "From Corporation" in this grid. The person grids reuse the same property name
    ''' with different captions.
    ''' </summary>
    Public Shared Property GiftToFromText As GridColumn
    Public Shared Property TSJTypeName As GridColumn

    Public Shared Property GiftDate As GridColumn
    Public Shared Property GiftDesc As GridColumn

    Public Shared Property GiftReasonText As GridColumn

    ''' <summary>
    ''' The number in this name must match the literal string assigned in the constructor, because
    ''' the column name is passed as text there.
    ''' </summary>
    Public Shared Property PostSeparator116543 As GridColumn

    Public Shared Property CurrencyCode As GridColumn
    Public Shared Property GiftAmt As GridColumn
    ''' <summary>
    ''' The only summed column: USD totals stay comparable across rows that carry different currency
    ''' codes.
    ''' </summary>
    Public Shared Property USDGiftAmt As GridColumn

    Public Shared Property CompositeExchangeRateDateText As GridColumn
    ''' <summary>
    ''' Right-pinned "&gt;&gt;" button, the single Write column of this grid.
    ''' </summary>
    Public Shared Property EditTaxGift_FromCorpButton As GridColumn

  End Structure

  Public Property Main_AddTaxGift_FromPersonButton As RalnoRo.WinForms.Controls.Buttons.Button

  Public Property TaxGift_FromPersonGrid As RalnoRo.WinForms.Controls.Grids.Grid

  ''' <summary>
  ''' Same shape as the corporate structure plus CompositeRelationshipText, and the same
  ''' Shared-property caveat applies: assignments are visible to every Fields instance.
  ''' </summary>
  Friend Structure TaxGift_FromPersonGrid_Columns

    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn

    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn


    Public Shared Property TaxGiftID As GridColumn
    Public Shared Property TaxReturnID As GridColumn

    Public Shared Property GiftToFromText As GridColumn
    Public Shared Property TSJTypeName As GridColumn

    Public Shared Property GiftDate As GridColumn
    Public Shared Property GiftDesc As GridColumn

    ''' <summary>
    ''' Present only in the two person structures; the constructor assigns it between GiftDesc and
    ''' GiftReasonText, matching this position.
    ''' </summary>
    Public Shared Property CompositeRelationshipText As GridColumn

    Public Shared Property GiftReasonText As GridColumn

    ''' <summary>
    ''' Numbered separator whose name matches the string assigned to it in the constructor.
    ''' </summary>
    Public Shared Property PostSeparator117445 As GridColumn

    Public Shared Property CurrencyCode As GridColumn
    Public Shared Property GiftAmt As GridColumn
    ''' <summary>
    ''' Summed in USD like the corporate grid's USD amount column; GiftAmt above carries no summary.
    ''' </summary>
    Public Shared Property USDGiftAmt As GridColumn

    Public Shared Property CompositeExchangeRateDateText As GridColumn
    ''' <summary>
    ''' Edit column for received personal gifts, named with this grid's prefix.
    ''' </summary>
    Public Shared Property EditTaxGift_FromPersonButton As GridColumn

  End Structure

  Public Property Main_AddTaxGift_ToPersonButton As RalnoRo.WinForms.Controls.Buttons.Button

  Public Property TaxGift_ToPersonGrid As RalnoRo.WinForms.Controls.Grids.Grid

  ''' <summary>
  ''' Mirrors the from-person structure property for property, so a column added to one person grid
  ''' usually needs the same change here and in the constructor.
  ''' </summary>
  Friend Structure TaxGift_ToPersonGrid_Columns

    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn

    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn


    Public Shared Property TaxGiftID As GridColumn
    Public Shared Property TaxReturnID As GridColumn

    Public Shared Property GiftToFromText As GridColumn
    Public Shared Property TSJTypeName As GridColumn

    Public Shared Property GiftDate As GridColumn
    Public Shared Property GiftDesc As GridColumn

    ''' <summary>
    ''' Relationship text for gifts made, set up the same way as in the from-person grid.
    ''' </summary>
    Public Shared Property CompositeRelationshipText As GridColumn

    Public Shared Property GiftReasonText As GridColumn

    ''' <summary>
    ''' Separator numbered for this grid, matching the literal string in the constructor.
    ''' </summary>
    Public Shared Property PostSeparator117458 As GridColumn

    Public Shared Property CurrencyCode As GridColumn
    Public Shared Property GiftAmt As GridColumn
    ''' <summary>
    ''' Summed column for gifts made; shares the numeric pattern of the other USD columns.
    ''' </summary>
    Public Shared Property USDGiftAmt As GridColumn

    Public Shared Property CompositeExchangeRateDateText As GridColumn
    ''' <summary>
    ''' Right-pinned edit button for gifts made, the last column assigned before
    ''' TaxGift_ToPersonGrid is built.
    ''' </summary>
    Public Shared Property EditTaxGift_ToPersonButton As GridColumn

  End Structure


#End Region

End Class
End Namespace
