' Builds the control definitions for a currency series list screen: header labels, a filter panel
' with two filter combo boxes and its buttons, one tab holding a grid with save and cancel
' buttons, and the grid with its full column set. All of this happens in the constructor, and
' every property stays Nothing until it runs. Column definitions go into shared properties of a
' nested structure, which are filled before the Grid is created with that structure's type and the
' series ID field as its key. The configuration passed in is kept and later handed to the tab
' strip's key handling.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Controls.Buttons
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports S = RalnoRo.WinForms.Settings.WFSV
Imports TELRAREL.Common.DAL


Namespace CurrencySeries.List
Public Class Fields
Implements IFields

    ''' <summary>
    ''' Kept from the constructor and used only when the tab strip's custom key handlers are set up
    ''' at the end of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Assigns every property in a fixed order, so a caller gets fully built controls. The
    ''' configuration is stored and passed on without any check.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        ' Nullable in its declaration, but this constructor always gives it a value.
        Me.AppScreenID = 5837

        Me._cfg = configuration

        Me.HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Currency Series Names"
        }

        ' No caption is set here, unlike the title label, so its text must come from elsewhere.
        Me.HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' The caption is read from the current user once, when the object is built. A later change
        ' of user is not shown unless a new instance is made. With AutoSize off, the text keeps to
        ' the label's own bounds and sits in the top-right corner.
        Me.HeaderPanelUserInfoLabel = New Label() With {
            .Caption = S.CurrentUser.DisplayName & " - " & S.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        Me.FilterPanelExpandedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White
        }

        ' Same caption as the expanded label but drawn vertically. It is the label paired with the
        ' expand button.
        Me.FilterPanelCollapsedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' All four filter panel buttons share a height of 29. In the Filter and Clear captions,
        ' the ampersand marks the access-key letter in the usual WinForms way.
        Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

        ' Starts with an empty caption in a small bold yellow font.
        Me.Filter_ValidationLabel = New Label() With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' The filter labels and the validation label get the Open design permission, as the filter
        ' combos do below. The grid tab and the save button are instead tied to the Admin security
        ' group.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Open
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Open
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Open

        ' The tab's name "Grid" is the same string the TabStrip below is given as its tab name.
        Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Currency Series Names"}
        Me.GridTab.ControlPermissions.SecurityGroup = "Admin"

        ' Neither button is a default tab stop. Only Save is marked as a data action and limited
        ' to the Admin group.
        Me.GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

        ' Each filter combo has a Name, the IsFilter flag, the Open permission and a paired label
        ' flagged IsFilterLabel. The second filter repeats this pattern.
        Me.CurrencyIDFilterComboBox = New ComboBox() With {.Name = "CurrencyIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.CurrencyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Open
        Me.CurrencyIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Currency:"}
        Me.CurrencyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Open

        Me.ExchangeRateSourceIDFilterComboBox = New ComboBox() With {.Name = "ExchangeRateSourceIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ExchangeRateSourceIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Open
        Me.ExchangeRateSourceIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Exchange Rate Source:"}
        Me.ExchangeRateSourceIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Open

        ' The first six columns are bookkeeping columns named by literal strings. All are TextBox
        ' columns with Hidden permission. The error button column alone has a width, 21, and is
        ' pinned left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Data columns take their names from the data layer's field constants, so they match the
        ' record fields. The series ID column is hidden and is also the key field given to the
        ' Grid.
        Grid_Columns.CurrencySeriesID = New GridColumn(TELRAREL.Common.DAL.Silos.CurrencySeries.Fields.CURRENCYSERIESID, ColumnType.LongText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Combo columns pass the lookup table's value field and display field as two later
        ' arguments: currency ID and code here, source ID and name in the next column. Each
        ' editable column passes True for two flags and names the Admin group.
        Grid_Columns.CurrencyID = New GridColumn(TELRAREL.Common.DAL.Silos.CurrencySeries.Fields.CURRENCYID, ColumnType.Combo, "Currency", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Open, False, False, True, True, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYID, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ExchangeRateSourceID = New GridColumn(TELRAREL.Common.DAL.Silos.CurrencySeries.Fields.EXCHANGERATESOURCEID, ColumnType.Combo, "Exchange Rate Source", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Open, False, False, True, True, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID, TELRAREL.Common.DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME, Nothing, Nothing, Nothing, Nothing)
        ' The name column and the LastUpdatedText column carry 25 and 26 in the same argument
        ' position. LastUpdatedText is Readonly and has its two flags False, unlike the editable
        ' columns.
        Grid_Columns.CurrencySeriesName = New GridColumn(TELRAREL.Common.DAL.Silos.CurrencySeries.Fields.CURRENCYSERIESNAME, ColumnType.TextBox, "Currency Series Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Open, False, False, True, True, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LastUpdatedText = New GridColumn(TELRAREL.Common.DAL.Silos.CurrencySeries.Fields.LASTUPDATEDTEXT, ColumnType.TextBox, "Last Updated By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Readonly, False, False, False, False, 26, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The delete column is an Image column with a literal name, header "X" and width 22,
        ' pinned right. It is the only column with True in the second boolean position.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Image, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Open, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Gets the column structure's type rather than the column values, and uses the series ID
        ' field as the row key. The columns are assigned just above, before this call.
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.CurrencySeries.Fields.CURRENCYSERIESID, PermissionType.Open, False, False, False, False, False, False, "Admin", True, Nothing, Nothing, Nothing, False, False)

        ' The strip holds only the grid tab, and "Grid" matches that tab's Name.
        Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)

    End Sub

    ''' <summary>
    ''' The properties are Shared, so they belong to the type and not to an instance. Each new
    ''' Fields object replaces the columns seen through every other instance.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property CurrencySeriesID As GridColumn
        Public Shared Property CurrencyID As GridColumn
        Public Shared Property ExchangeRateSourceID As GridColumn
        Public Shared Property CurrencySeriesName As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        Public Shared Property DeleteButton As GridColumn

    End Structure

    ''' <summary>
    ''' Only the three header labels implement IFields. The remaining properties are plain public
    ''' properties that the interface does not cover.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    Public Property AppScreenID As Integer?
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    Public Property CurrencyIDFilterComboBox As ComboBox
    Public Property CurrencyIDFilterComboBox_Label As Label
    Public Property ExchangeRateSourceIDFilterComboBox As ComboBox
    Public Property ExchangeRateSourceIDFilterComboBox_Label As Label
    Public Property Grid As Grid

End Class
End Namespace
