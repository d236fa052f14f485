' Builds, in one constructor, every control the daily exchange rate list screen exposes: header
' labels, a collapsible filter panel with currency, source and date-range filters, and a single
' tab holding an editable grid. Nothing here handles events or loads data; the class creates and
' configures controls and publishes them as properties, three of them through IFields. The grid's
' columns are Shared properties of the nested Grid_Columns structure and are all assigned before
' the Grid is built from that structure's type, which is the only link between the columns and the
' grid. The tab strip is built last and handed the stored configuration for its key handlers.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons

Namespace ExchangeRateDate.List

Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept so the tab strip, created at the end of the constructor, can be given it for its custom
    ''' key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    Public Property AppScreenID As Integer? = 5832
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    Public Property EditCSVImport_ExchangeRateDateButton As Button
    Public Property ViewExchangeRateDateImportButton As Button
    Public Property CurrencyIDFilterComboBox As ComboBox
    Public Property CurrencyIDFilterComboBox_Label As Label
    Public Property ExchangeRateSourceIDFilterComboBox As ComboBox
    Public Property ExchangeRateSourceIDFilterComboBox_Label As Label
    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label
    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label
    ''' <summary>
    ''' The constructor leaves this Nothing; as a Boolean? it has a third state distinct from False,
    ''' so readers must test for Nothing before using its value.
    ''' </summary>
    Public Property HasExchangeRateDateImport As Boolean? = Nothing
    Public Property Grid As Grid

    ''' <summary>
    ''' Column definitions live in Shared properties, so there is one set per type rather than per
    ''' Fields instance, and each new Fields replaces every column here. The first six are the
    ''' hidden bookkeeping columns for validity, change, deletion and error state, named by literal
    ''' strings rather than data fields.
    ''' </summary>
    Friend Structure Grid_Columns
        '******************************************
        '** COLUMNS HIDDEN OR CANNOT BE DISABLED **
        '******************************************

        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property ExchangeRateDateID As GridColumn

        Public Shared Property CurrencyID As GridColumn
        Public Shared Property ExchangeRateDate As GridColumn
        Public Shared Property ExchangeRate As GridColumn
        Public Shared Property ExchangeRateSourceID As GridColumn
        Public Shared Property IsFileImport As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With
            {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Daily Exchange Rates"
            }

        HeaderPanelSubTitleLabel = New Label With
            {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }
        ' Caption joins the current user's display name and role with a spaced dash, so display
        ' name A and role B give "A - B". AutoSize is off and the text is aligned top-right.
        HeaderPanelUserInfoLabel = New Label With
        {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        'filter panel
        FilterPanelExpandedFilterLabel = New Label With
        {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White
        }

        ' Twin of the expanded label, differing only in vertical text orientation; the << and >>
        ' buttons below are the matching collapse and expand pair.
        FilterPanelCollapsedFilterLabel = New Label With
        {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

        Filter_ValidationLabel = New Label With
            {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

        '*****************************
        '** DEFINE EXPANDED CONTROLS**
        '*****************************
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide
        ' These labels, like every filter input and filter label below, get DesignPermissionType
        ' AlwaysHide. The grid tab, the Save and import buttons, the grid columns and the Grid are
        ' gated by the Admin security group instead.
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide

        '*****************************
        '** DEFINE GRID TAB **
        '*****************************
        GridTab = New Tab With
        {
            .Name = "Grid",
           .Caption = "Daily Exchange Rates"
        }

        ' Restricting the only tab to Admin covers the whole grid view. The columns and the Grid
        ' repeat the same group name, so renaming the group means changing every "Admin" string in
        ' this constructor.
        GridTab.ControlPermissions.SecurityGroup = "Admin"

        ' Cancel has no security group and is not a data action. Save is flagged IsDataAction and
        ' restricted to Admin. Neither takes a default tab stop.
        GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

        ' Both import buttons are explicitly not data actions and, like Save, are restricted to
        ' Admin. Their Name values drop the Button suffix that the property names carry.
        EditCSVImport_ExchangeRateDateButton = New Button With {.Caption = "Import &Daily Exchange Rates File", .Name = "EditCSVImport_ExchangeRateDate", .Height = 29, .IsDataAction = False}
        EditCSVImport_ExchangeRateDateButton.ControlPermissions.SecurityGroup = "Admin"
        ViewExchangeRateDateImportButton = New Button With {.Caption = "Pending D&aily Exchange Rates Import >>", .Name = "ViewExchangeRateDateImport", .Height = 29, .IsDataAction = False}
        ViewExchangeRateDateImportButton.ControlPermissions.SecurityGroup = "Admin"

        CurrencyIDFilterComboBox = New ComboBox With {.Name = "CurrencyIDFilterComboBox", .IsFilter = True, .Height = 23}
        CurrencyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide
        CurrencyIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Currency:"}
        CurrencyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide
        ExchangeRateSourceIDFilterComboBox = New ComboBox With {.Name = "ExchangeRateSourceIDFilterComboBox", .IsFilter = True, .Height = 23}
        ExchangeRateSourceIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide
        ExchangeRateSourceIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Exchange Rate Source:"}
        ExchangeRateSourceIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide

        ' The bounds are parsed with CDate from strings. Day and month are both 01, so 01/01/1900
        ' and 01/01/2050 give 1 January whichever day-month order the current culture uses.
        DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide
        DateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date From:"}
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide

        ' Mirrors Date From exactly apart from its name and label, so any change to the format or
        ' bounds must be made in both.
        DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide
        DateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date To:"}
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysHide


        ' Each bookkeeping column gets only a name and the Text type, and each name is the same
        ' string as its property name.
        Fields.Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text)
        Fields.Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text)
        Fields.Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text)
        Fields.Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text)
        ' The error button column is the one bookkeeping column built with extra arguments,
        ' including Telerik's PinnedColumnPosition.Left, which keeps it fixed at the grid's left
        ' edge while scrolling.
        Fields.Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Fields.Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text)



        '*****************************
        '** DEFINE EDITABLE GRID **
        '*****************************

        Grid_Columns.ExchangeRateDateID = New GridColumn(DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATEDATEID, ColumnType.Numerical)
        ' Data columns take their names from the ExchangeRateDate field constants.
        ' ExchangeRateDateID, set just above with only a name and type, is the same field the Grid
        ' is keyed on. The Currency dropdown ends with the Currency id and code fields, the same
        ' id/text pairing the source column uses with the source id and name.
        Grid_Columns.CurrencyID = New GridColumn(DAL.Silos.ExchangeRateDate.Fields.CURRENCYID, ColumnType.DropDown, "Currency", , , ColumnPermissionType.Editable, , , True, True, , , , "Admin", , , , , ContentAlignment.MiddleLeft, DAL.Silos.Currency.Fields.CURRENCYID, DAL.Silos.Currency.Fields.CURRENCYCODE)
        ' Both format arguments are dd MMM yyyy, so in an English culture the first of January
        ' 1900 shows as 01 Jan 1900. The strings 01/01/1900 and 01/01/2050 match the filter
        ' pickers' bounds.
        Grid_Columns.ExchangeRateDate = New GridColumn(DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATEDATE, ColumnType.Date, "Date", 90, , ColumnPermissionType.Editable, , , True, True, , "01/01/1900", "01/01/2050", "Admin", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
        ' vbNewLine splits the header over two lines. The custom format groups digits in threes
        ' and always shows four decimals, so 1234.5 displays as 1,234.5000, and n4 likewise gives
        ' four decimals. The argument positions that hold the date column's 01/01/1900 and
        ' 01/01/2050 hold 0 and 100000000000.0 here.
        Grid_Columns.ExchangeRate = New GridColumn(DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATE, ColumnType.Numerical, "Exchange Rate" & vbNewLine & "(to US$ on division basis)", 90, , ColumnPermissionType.Editable, , , , True, , 0, 100000000000.0, "Admin", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.0000", "n4")
        Grid_Columns.ExchangeRateSourceID = New GridColumn(DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATESOURCEID, ColumnType.DropDown, "Exchange Rate Source", , , ColumnPermissionType.Editable, , , , True, , , , "Admin", , , , , ContentAlignment.MiddleLeft, DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID, DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME)
        ' File Import and Last Updated are the only data columns given View_Only rather than
        ' Editable.
        Grid_Columns.IsFileImport = New GridColumn(DAL.Silos.ExchangeRateDate.Fields.ISFILEIMPORT, ColumnType.Checkbox, "File" & vbNewLine & "Import?", 60, , ColumnPermissionType.View_Only, , , , , , , , "Admin", , , , , ContentAlignment.MiddleCenter)
        Grid_Columns.LastUpdatedText = New GridColumn(DAL.Silos.ExchangeRateDate.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", , , ColumnPermissionType.View_Only, , , , , 26, , , "Admin", , , , , ContentAlignment.MiddleLeft)
        ' The delete column is not a data field, so it uses the literal name GRID_DELETEBUTTON,
        ' the Delete_Button type and the header X. It is pinned to the right edge, mirroring the
        ' error button pinned on the left.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Delete_Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, ColumnPermissionType.Editable, , True, , , , , , "Admin")
        ' Grid receives only the Grid_Columns type, not the column objects, so the columns it can
        ' reach are the Shared properties assigned above, and they must be set before this line.
        ' It is keyed on EXCHANGERATEDATEID, the same field as the ExchangeRateDateID column.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATEDATEID, ColumnPermissionType.Editable, , , , , , , "Admin", True)

        ' The strip holds just GridTab and is given "Grid", which matches that tab's Name.
        ' UseCustomKeyHandlers runs after the strip exists and uses _cfg, which is assigned at the
        ' top of the constructor.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub


End Class

End Namespace
