' Builds every control of the Standard Fees list screen in one constructor. It creates the header
' labels, the collapsible filter panel, four filter combo boxes with labels, the save, cancel and
' export buttons, the grid's column definitions and a tab strip that holds the single grid tab.
' Column definitions are stored in shared properties of the nested Grid_Columns structure, and the
' grid is then created from that structure's type, so the columns must be assigned before the
' grid. Because those properties are Shared, each new instance overwrites the columns reachable
' through the structure. The configuration passed in is used only to set up custom key handling on
' the tab strip.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace ProjectPrice.List

''' <summary>
''' Exposes each control as a settable public property; of these, only the three header labels are
''' bound to IFields members.
''' </summary>
Public Class Fields
  Implements IFields
#Region " Private Data Members (including controls) "

  ''' <summary>
  ''' Kept from the constructor and read only when the tab strip's key handlers are set up.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
#Region "Header Panel"
  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region
#Region "Filter Panel"
  Public Property FilterPanelClearButton As Button
  Public Property FilterPanelFilterButton As Button
  Public Property FilterPanelExpandedFilterLabel As Label
  Public Property FilterPanelCollapsedFilterLabel As Label
  Public Property FilterPanelCollapseButton As Button
  Public Property FilterPanelExpandButton As Button
  Public Property Filter_ValidationLabel As Label
#End Region

  ''' <summary>
  ''' Set per instance to a fixed screen number; the property is nullable, so it can be cleared or
  ''' replaced after construction.
  ''' </summary>
  Public Property AppScreenID() As Integer? = 4785

  Public Property Tabs() As TabStrip
  Public Property GridTab() As Tab
  Public Property GridSaveButton() As Button
  Public Property GridCancelButton() As Button
  Public Property ExportReportButton() As Button
  Public Property CalendarYearFilterComboBox() As ComboBox
  Public Property CalendarYearFilterComboBox_Label() As Label
  Public Property ProjectTypeIDFilterComboBox() As ComboBox
  Public Property ProjectTypeIDFilterComboBox_Label() As Label
  Public Property ProjectComplexityIDFilterComboBox() As ComboBox
  Public Property ProjectComplexityIDFilterComboBox_Label() As Label
  Public Property CurrencyIDFilterComboBox() As ComboBox
  Public Property CurrencyIDFilterComboBox_Label() As Label
  ''' <summary>
  ''' Created after every Grid_Columns entry has been assigned.
  ''' </summary>
  Public Property Grid() As Grid

#End Region

#Region " Structures "

  ''' <summary>
  ''' Each shared property holds one column definition. Because the values belong to the type rather
  ''' than to a Fields instance, two screens built one after the other end up sharing the later set.
  ''' The grid receives only this structure's type, from which these properties can be reached.
  ''' </summary>
  Friend Structure Grid_Columns

    ''' <summary>
    ''' The six status columns are read-only text columns with no caption and identical settings,
    ''' except COLUMN_ERRORBUTTON, which is pinned left and passes 21 as its fourth argument.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    ''' <summary>
    ''' Most lookup columns are paired with a read-only text column from the same ProjectPrice silo,
    ''' such as ProjectTypeID with ProjectTypeCode.
    ''' </summary>
    Public Shared Property ProjectPriceID As GridColumn
    Public Shared Property CalendarYear As GridColumn
    Public Shared Property ProjectTypeID As GridColumn
    Public Shared Property ProjectTypeCode As GridColumn
    Public Shared Property ProjectComplexityID As GridColumn
    Public Shared Property ProjectComplexityName As GridColumn
    Public Shared Property CurrencyID As GridColumn
    Public Shared Property CurrencyCode As GridColumn
    Public Shared Property StandardPrice As GridColumn
    Public Shared Property DeleteButton As GridColumn
  End Structure
#End Region

  ''' <summary>
  ''' Creates and styles the controls in a fixed order: header and filter-panel labels and buttons,
  ''' grid buttons, filters, grid columns, the grid itself and finally the tab strip.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' The same "Standard Fees" text also names the grid tab and the security group used throughout
    ' below.
    HeaderPanelTitleLabel = New Label With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "Standard Fees"
      }

    ' Gets only font and colour here; no caption is set in this class.
    HeaderPanelSubTitleLabel = New Label With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow
      }

    ' The caption is read from the current user once, at construction, so later changes to that
    ' name or role do not appear in this label.
    HeaderPanelUserInfoLabel = New Label With {
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = StyleHelper.GetFont(8.25, False, False),
      .ForeColor = Color.White,
      .TextAlignment = ContentAlignment.TopRight
      }

    ' Filters
    FilterPanelExpandedFilterLabel = New Label With {
      .Caption = "Filters",
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White
      }
    ' Same caption and font as the expanded label but drawn vertically, for the collapsed state of
    ' the panel.
    FilterPanelCollapsedFilterLabel = New Label With {
      .Caption = "Filters",
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .TextOrientation = Orientation.Vertical
      }
    ' Every button here uses a height of 29, and every filter combo box uses 23.
    FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
    FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
    FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
    FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
    ' Starts with an empty caption, and nothing in this class sets its text afterwards.
    Filter_ValidationLabel = New Label With {
      .Caption = "",
      .Font = StyleHelper.GetFont(8, True, False),
      .ForeColor = Color.FromArgb(255, 247, 91)
      }
    ' These three panel labels are marked DESIGN_TIME_HIDDEN, as are all filter combo boxes and
    ' their labels below; the buttons get no such setting.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN

    ' The tab, the save button and the export button carry the "Standard Fees" security group; the
    ' cancel button does not.
    GridTab = New Tab With {.Name = "Grid", .Caption = "Standard Fees"}
    GridTab.ControlPermissions.SecurityGroup = "Standard Fees"
    ' Cancel and save are both excluded from default tab stops; only save is flagged as a data
    ' action, and export is explicitly not.
    GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
    GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    GridSaveButton.ControlPermissions.SecurityGroup = "Standard Fees"
    ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
    ExportReportButton.ControlPermissions.SecurityGroup = "Standard Fees"

    'Filters
    CalendarYearFilterComboBox = New ComboBox With {.Name = "CalendarYearFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
    CalendarYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    ' Engagement year is the only filter marked IsRequired, which the trailing asterisk in its
    ' label shows; the other three filters are optional.
    CalendarYearFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Engagement Year: *"}
    CalendarYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    ' The project type, complexity and currency filters follow one pattern: a named combo box
    ' flagged IsFilter, a white filter label, and both hidden at design time.
    ProjectTypeIDFilterComboBox = New ComboBox With {.Name = "ProjectTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
    ProjectTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    ProjectTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Type:"}
    ProjectTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    ProjectComplexityIDFilterComboBox = New ComboBox With {.Name = "ProjectComplexityIDFilterComboBox", .IsFilter = True, .Height = 23}
    ProjectComplexityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    ProjectComplexityIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Complexity:"}
    ProjectComplexityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    CurrencyIDFilterComboBox = New ComboBox With {.Name = "CurrencyIDFilterComboBox", .IsFilter = True, .Height = 23}
    CurrencyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN
    CurrencyIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Currency:"}
    CurrencyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DESIGN_TIME_HIDDEN

    ' Status columns use literal names rather than silo field constants.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextColumn, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextColumn, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextColumn, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextColumn, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextColumn, Nothing, 21,
      PinnedColumnPosition.Left, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextColumn, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The key column; its field name is the same PROJECTPRICEID constant that is later passed to
    ' the Grid constructor.
    Grid_Columns.ProjectPriceID = New GridColumn(
      TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.PROJECTPRICEID,
      ColumnType.NumericColumn,
      Nothing,
      Nothing,
      PinnedColumnPosition.None,
      PermissionType.READONLY,
      False, False, False, False,
      Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Lookup columns pass the "Standard Fees" group and a pair of lookup field names. Calendar
    ' year passes CALENDARYEAR as both members of the pair, while the others pass an ID followed
    ' by a code or a name. vbCrLf splits this header over two lines, and "d0" is the .NET integer
    ' format with no decimal places.
    Grid_Columns.CalendarYear = New GridColumn(
      TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.CALENDARYEAR,
      ColumnType.DropDownColumn,
      "Engagement" & vbCrLf & "Year",
      Nothing,
      PinnedColumnPosition.None,
      PermissionType.DESIGN_TIME_HIDDEN,
      False, False, True, True,
      Nothing, Nothing, Nothing,
      "Standard Fees",
      ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft,
      CalendarYear.Fields.CALENDARYEAR,
      CalendarYear.Fields.CALENDARYEAR,
      Nothing,
      "################0",
      "d0",
      Nothing)
    ' Lists project types from the simple-list silo, pairing the type ID with its code. The
    ' read-only ProjectTypeCode column declared next carries the same code from the ProjectPrice
    ' row.
    Grid_Columns.ProjectTypeID = New GridColumn(
      TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.PROJECTTYPEID,
      ColumnType.DropDownColumn,
      "Project Type",
      Nothing,
      PinnedColumnPosition.None,
      PermissionType.DESIGN_TIME_HIDDEN,
      False, False, True, True,
      Nothing, Nothing, Nothing,
      "Standard Fees",
      ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft,
      ProjectType_SimpleList.Fields.PROJECTTYPEID,
      ProjectType_SimpleList.Fields.PROJECTTYPECODE,
      Nothing, Nothing, Nothing, Nothing)
    ' Companion text columns are read-only and have no caption, like the status columns.
    Grid_Columns.ProjectTypeCode = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.PROJECTTYPECODE, ColumnType.TextColumn, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProjectComplexityID = New GridColumn(
      TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.PROJECTCOMPLEXITYID,
      ColumnType.DropDownColumn,
      "Complexity",
      Nothing,
      PinnedColumnPosition.None,
      PermissionType.DESIGN_TIME_HIDDEN,
      False, False, True, True,
      Nothing, Nothing, Nothing,
      "Standard Fees",
      ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft,
      ProjectComplexity.Fields.PROJECTCOMPLEXITYID,
      ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME,
      Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProjectComplexityName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.PROJECTCOMPLEXITYNAME, ColumnType.TextColumn, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.CurrencyID = New GridColumn(
      TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.CURRENCYID,
      ColumnType.DropDownColumn,
      "Currency",
      Nothing,
      PinnedColumnPosition.None,
      PermissionType.DESIGN_TIME_HIDDEN,
      False, False, True, True,
      Nothing, Nothing, Nothing,
      "Standard Fees",
      ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft,
      TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYID,
      TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE,
      Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.CurrencyCode = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.CURRENCYCODE, ColumnType.TextColumn, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The only right-aligned data column. Unlike the lookups, its third flag is False, and it
    ' passes 0 and 100000000000.0 in slots the other columns leave as Nothing. "n2" is the .NET
    ' number format with group separators and two decimals, so 1234.5 shows as 1,234.50 under an
    ' English culture.
    Grid_Columns.StandardPrice = New GridColumn(
      TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.STANDARDPRICE,
      ColumnType.NumericColumn,
      "Standard Fee",
      90,
      PinnedColumnPosition.None,
      PermissionType.DESIGN_TIME_HIDDEN,
      False, False, False, True,
      Nothing,
      0,
      100000000000.0R,
      "Standard Fees",
      ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleRight,
      Nothing, Nothing, Nothing,
      "#####,###,###,###,##0.00",
      "n2",
      Nothing)

    ' A button column captioned "X" and pinned right; it is the only column whose second boolean
    ' is True.
    Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.ButtonColumn, "X", 22, PinnedColumnPosition.Right,
                                               PermissionType.DESIGN_TIME_HIDDEN, False, True, False, False, Nothing, Nothing, Nothing, "Standard Fees",
                                               ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Built from the structure's type, with PROJECTPRICEID as the key field and "Standard Fees" as
    ' its group. It follows the column assignments so that the shared properties are already
    ' filled when the grid is created.
    Grid = New Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.ProjectPrice.Fields.PROJECTPRICEID,
                PermissionType.DESIGN_TIME_HIDDEN,
                False,
                False,
                False,
                False,
                False,
                False,
                "Standard Fees",
                True,
                Nothing,
                Nothing,
                Nothing,
                False,
                False)

    ' The tab strip holds only GridTab, and the string "Grid" matches that tab's Name.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
    ' The only place the stored configuration is used.
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub
End Class
End Namespace
