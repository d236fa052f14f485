' Builds every control and grid column definition for the annual exchange rate list screen in one
' constructor, and exposes them as properties for the rest of the screen to place and wire up. The
' constructor creates the header labels, then the filter panel labels, buttons and filter inputs,
' then the Admin-gated tab, buttons and grid columns, and last the grid and tab strip. Column
' definitions live in shared properties of the nested Grid_Columns structure, so they are shared
' across instances and each new Fields replaces them. The columns are filled in before the grid is
' built, because the grid receives only the structure's type, and IsNotUSD is built before the
' columns that refer to it.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Filters
Imports RalnoRo.WinForms.Controls.Validators
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes

Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.BLL
Imports Silos = TELRAREL.Common.DAL.Silos

Namespace ExchangeRate.List

  Public Class Fields
    Implements IFields


    ''' <summary>
    ''' Kept only so the tab strip can be given it at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Order matters in here: Grid_Columns members are read by later statements, IsNotUSD by the
    ''' delete and rate columns, and all of them by the Grid constructor.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration


      'Header Panel
      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Annual Exchange Rates"}
      ' No caption is set here, so the subtitle stays blank until other code fills it.
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is the current user's display name and role joined by " - ". With AutoSize off
      ' and top-right alignment, the text keeps to the right edge of whatever bounds the layout
      ' gives it.
      HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}


      'Filter Panel - Labels
      FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      ' Same text as the expanded label, but drawn vertically for the collapsed state of the
      ' filter panel.
      FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}


      'Filter Panel - Buttons
      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      ' The expand and collapse buttons both use a height of 29, like every other button created
      ' here.
      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
      ' The ampersands set access keys, so Alt+F runs Filter and Alt+L runs Clear.
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}


      'Filter Panel - Labels
      Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

      'Set View permission for all Panel - Labels
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.View
      ' These labels get only View permission at design time, so they show without being editable.
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.View
      ' The validation label also gets View permission at design time.
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.View


      ' The name "Grid" is the same key passed to the TabStrip below as its selected tab.
      GridTab = New Tab() With {.Name = "Grid", .Caption = "Annual Exchange Rates"}
      ' Limits the tab to the "Admin" security group.
      GridTab.ControlPermissions.SecurityGroup = "Admin"

      ' DefaultTabStop False keeps Cancel, and Save below, out of the tab order by default.
      GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      ' Save is the only button here flagged as a data action; the import and pending-import
      ' buttons set IsDataAction False.
      GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      ' Save is limited to the "Admin" security group, like the grid tab.
      GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

      'Import Excel Files Button
      EditExcelImport_ExchangeRateButton = New Button With {.Caption = "Import Annual E&xchange Rates File", .Name = "EditExcelImport_ExchangeRate", .Height = 29, .IsDataAction = False}
      ' Limited to the "Admin" security group; its access key is Alt+X.
      EditExcelImport_ExchangeRateButton.ControlPermissions.SecurityGroup = "Admin"

      'Pending Import Button
      ViewExchangeRateImportButton = New Button With {.Caption = "&Pending Annual Exchange Rates Import >>", .Name = "ViewExchangeRateImport", .Height = 29, .IsDataAction = False}
      ' Also limited to "Admin"; its access key is Alt+P, and the ">>" in the caption points to
      ' the pending import view.
      ViewExchangeRateImportButton.ControlPermissions.SecurityGroup = "Admin"

      'Currency ID
      CurrencyIDFilterComboBox = New ComboBox() With {.Name = "CurrencyIDFilterComboBox", .IsFilter = True, .Height = 23}
      ' Each filter input is marked IsFilter and given View permission, and each is paired with a
      ' label marked IsFilterLabel.
      CurrencyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View
      ' The label paired with the currency filter box.
      CurrencyIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Currency:"}
      ' View permission for the currency label as well.
      CurrencyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View

      'Calendar Year
      CalendarYearFilterComboBox = New ComboBox() With {.Name = "CalendarYearFilterComboBox", .IsFilter = True, .Height = 23}
      ' The year filter follows the same pattern as the currency filter.
      CalendarYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View
      CalendarYearFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Year:"}
      CalendarYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View


      'Exchange Rate Source
      FilterExchangeRateSourceIDFilterComboBox = New ComboBox() With {.Name = "FilterExchangeRateSourceIDFilterComboBox", .IsFilter = True, .Height = 23}
      ' The source filter's name starts with "Filter", matching the hidden
      ' FilterExchangeRateSourceID column below.
      FilterExchangeRateSourceIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View
      FilterExchangeRateSourceIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Exchange Rate Source:"}
      FilterExchangeRateSourceIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View


      ' Displays values as day/month/year, and its range bounds are given as strings in that same
      ' order. Its name matches the hidden LastUpdatedDateFrom grid column.
      LastUpdatedDateFromFilterDatePicker = New DatePicker() With {.Name = "LastUpdatedDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
      LastUpdatedDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.View
      LastUpdatedDateFromFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Last Updated Date From:"}
      LastUpdatedDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.View

      'Grid Common Columns
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Standard, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Standard, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Standard, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Standard, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Only the error button differs: it is 21 wide and pinned to the left edge, though still
      ' hidden by permission.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Standard, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Standard, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      'Other Columns
      Grid_Columns.ExchangeRateID = New GridColumn(Silos.ExchangeRate.Fields.EXCHANGERATEID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Hidden source ID column whose name matches the source filter combo box.
      Grid_Columns.FilterExchangeRateSourceID = New GridColumn(Silos.ExchangeRate.Fields.FILTEREXCHANGERATESOURCEID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Hidden boolean column; it is passed to the delete column and set as the RuleColumn of both
      ' rate columns.
      Grid_Columns.IsNotUSD = New GridColumn(Silos.ExchangeRate.Fields.ISNOTUSD, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Hidden column whose name matches the last-updated date filter picker.
      Grid_Columns.LastUpdatedDateFrom = New GridColumn(Silos.ExchangeRate.Fields.LASTUPDATEDDATEFROM, ColumnType.Standard, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Combo box column whose stored value is the currency ID and whose shown text is the
      ' currency code. It uses View permission and the "Admin" group, and sets the two flags in
      ' the ninth and tenth arguments to True.
      Grid_Columns.CurrencyID = New GridColumn(Silos.ExchangeRate.Fields.CURRENCYID, ColumnType.ComboBox, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, True, True, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Currency.Fields.CURRENCYID, Silos.Currency.Fields.CURRENCYCODE, Nothing, Nothing, Nothing, Nothing)
      ' The same calendar year field serves as both value and display member, so the list shows
      ' the stored year itself.
      Grid_Columns.CalendarYear = New GridColumn(Silos.ExchangeRate.Fields.CALENDARYEAR, ColumnType.ComboBox, "Calendar Year", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, True, True, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.CalendarYear.Fields.CALENDARYEAR, Silos.CalendarYear.Fields.CALENDARYEAR, Nothing, Nothing, Nothing, Nothing)
      ' Decimal column, 90 wide, right-aligned, whose header breaks onto two lines at vbCrLf.
      ' Entries range from 0 to 100000000000.0. Both format strings show four decimals, so 1234.5
      ' shows as 1,234.5000.
      Grid_Columns.ExchangeRate = New GridColumn(Silos.ExchangeRate.Fields.EXCHANGERATE, ColumnType.Decimal, "Annual Average Exchange" & vbCrLf & "Rate (to US$ on division basis)", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, True, Nothing, 0, 100000000000.0, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
      ' Value is the source ID and the shown text is the source name.
      Grid_Columns.ExchangeRateSourceID = New GridColumn(Silos.ExchangeRate.Fields.EXCHANGERATESOURCEID, ColumnType.ComboBox, "Annual Average" & vbCrLf & "Exchange Rate Source", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, True, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID, Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME, Nothing, Nothing, Nothing, Nothing)
      ' The year-end rate copies the annual rate's width, range, alignment and four-decimal
      ' formats.
      Grid_Columns.TreasuryExchangeRate = New GridColumn(Silos.ExchangeRate.Fields.TREASURYEXCHANGERATE, ColumnType.Decimal, "Year End Exchange" & vbCrLf & "Rate (to US$ on division basis)", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, True, Nothing, 0, 100000000000.0, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
      ' Uses the same source lookup as the annual rate source column.
      Grid_Columns.TreasuryExchangeRateSourceID = New GridColumn(Silos.ExchangeRate.Fields.TREASURYEXCHANGERATESOURCEID, ColumnType.ComboBox, "Year End" & vbCrLf & "Exchange Rate Source", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, True, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID, Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME, Nothing, Nothing, Nothing, Nothing)
      ' The only column with Display permission; it also has 26 in the eleventh argument, which
      ' the other columns leave as Nothing.
      Grid_Columns.LastUpdatedText = New GridColumn(Silos.ExchangeRate.Fields.LASTUPDATEDTEXT, ColumnType.Standard, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.Display, False, False, False, False, 26, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      'Delete
      Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Delete, "X", 22, PinnedColumnPosition.Right, PermissionType.View, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.IsNotUSD)
      'Other
      Grid_Columns.ExchangeRate.RuleColumn = Grid_Columns.IsNotUSD
      ' Both rate columns get IsNotUSD as their RuleColumn. The delete column, created just before
      ' this, also takes IsNotUSD as its last argument, so IsNotUSD must already exist or Nothing
      ' would be linked instead.
      Grid_Columns.TreasuryExchangeRate.RuleColumn = Grid_Columns.IsNotUSD

      ' Receives the Grid_Columns type, not column instances, along with the ID field as key, View
      ' permission and the "Admin" group. That is why every column above is set before this line.
      Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Silos.ExchangeRate.Fields.EXCHANGERATEID, PermissionType.View, False, False, False, False, False, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

      ' A strip holding only the grid tab, with "Grid" matching that tab's Name.
      Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
      ' Hands over the stored configuration to set up the tab strip's custom key handling.
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' The three header labels are the only properties here tied to IFields members.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The properties from here down have no Implements clause, so callers reach them through the
    ''' Fields type rather than IFields.
    ''' </summary>
    Public Property FilterPanelClearButton As Button

    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label

    Public Property FilterPanelCollapsedFilterLabel As Label

    Public Property FilterPanelCollapseButton As Button

    Public Property FilterPanelExpandButton As Button

    Public Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' A nullable property with a default value, not set by the constructor.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4173 'ExchangeRate

    Public Property Tabs As TabStrip

    Public Property GridTab As Tab

    Public Property GridSaveButton As Button

    Public Property GridCancelButton As Button

    Public Property EditExcelImport_ExchangeRateButton As Button

    Public Property ViewExchangeRateImportButton As Button

    Public Property CurrencyIDFilterComboBox As ComboBox

    Public Property CurrencyIDFilterComboBox_Label As Label

    Public Property CalendarYearFilterComboBox As ComboBox

    Public Property CalendarYearFilterComboBox_Label As Label

    Public Property FilterExchangeRateSourceIDFilterComboBox As ComboBox

    Public Property FilterExchangeRateSourceIDFilterComboBox_Label As Label

    Public Property LastUpdatedDateFromFilterDatePicker As DatePicker

    Public Property LastUpdatedDateFromFilterDatePicker_Label As Label

    ''' <summary>
    ''' Three states: Nothing until other code sets it, then True or False. The constructor leaves
    ''' it alone.
    ''' </summary>
    Public Property HasExchangeRateImport As Boolean? = Nothing

    ''' <summary>
    ''' The fully qualified type keeps this property's type separate from the Grid property name.
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Holds only shared properties, so it works as one registry per process. Every Fields
    ''' constructor overwrites all its members, and the grid is given this type to find its columns.
    ''' </summary>
    Friend Structure Grid_Columns
      ''' <summary>
      ''' The bookkeeping columns are all created hidden.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      'FK and Searchable Columns
      Public Shared Property ExchangeRateID As GridColumn
      ''' <summary>
      ''' These columns are hidden, used for keys, filters and rules rather than shown to the user.
      ''' </summary>
      Public Shared Property FilterExchangeRateSourceID As GridColumn
      Public Shared Property IsNotUSD As GridColumn
      Public Shared Property LastUpdatedDateFrom As GridColumn

      'Editable Columns
      Public Shared Property CurrencyID As GridColumn
      ''' <summary>
      ''' Each of these is a visible, View-permission column in the "Admin" group.
      ''' </summary>
      Public Shared Property CalendarYear As GridColumn
      Public Shared Property ExchangeRate As GridColumn
      Public Shared Property ExchangeRateSourceID As GridColumn
      Public Shared Property TreasuryExchangeRate As GridColumn
      Public Shared Property TreasuryExchangeRateSourceID As GridColumn

      'Display 
      Public Shared Property LastUpdatedText As GridColumn

      'Delete
      Public Shared Property DeleteButton As GridColumn
    End Structure
  End Class

End Namespace
