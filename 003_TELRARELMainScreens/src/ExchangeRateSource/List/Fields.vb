' Sets up everything the exchange rate source list screen shows, all inside the constructor: the
' header labels, one grid tab, the save and cancel buttons, the grid column definitions and the
' grid itself. The column definitions are stored in the shared properties of Grid_Columns, and the
' grid is then built with GetType(Grid_Columns), so every column is assigned before the Grid is
' constructed. The tab, the save button and the user-facing columns carry the "Admin" security
' group, but the cancel button does not. The tab strip wraps the single grid tab and is wired to
' key handlers from the configuration passed in.
Imports ExchangeRateSourceSilo = TELRAREL.Common.DAL.Silos.ExchangeRateSource
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace ExchangeRateSource.List
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Kept only so the constructor can hand it to Tabs.UseCustomKeyHandlers once the tab strip
  ''' exists.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(configuration As Configuration)
    _cfg = configuration

    'Controls
    HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Exchange Rate Sources"}
    HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
    ' The user name and role are copied into the caption once, at construction, so a later change
    ' to the current user does not update this label.
    HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

    'Tabs
    GridTab = New Tab With {.Name = "Grid", .Caption = "Exchange Rate Sources"}
    ' Restricting the tab to "Admin" controls access to the whole grid, on top of the per-column
    ' groups set below.
    GridTab.ControlPermissions.SecurityGroup = "Admin"

    'Buttons
    GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
    ' Only the save button is marked as a data action and given the "Admin" group, so a user
    ' outside that group can still cancel.
    GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

    'Grid
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullLock, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullLock, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullLock, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullLock, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The error button column is pinned left, so it stays in view while the other columns scroll
    ' sideways.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.FullLock, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullLock, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The ID column is locked, and the grid below uses the same silo field as its key.
    Grid_Columns.ExchangeRateSourceID = New GridColumn(ExchangeRateSourceSilo.Fields.EXCHANGERATESOURCEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullLock, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Unlike the state columns, the name column is FullUnlock with the "Admin" group, so Admin
    ' users can edit it.
    Grid_Columns.ExchangeRateSourceName = New GridColumn(ExchangeRateSourceSilo.Fields.EXCHANGERATESOURCENAME, ColumnType.Text, "Exchange Rate Source Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullUnlock, False, False, True, True, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' vbCrLf splits the header over two lines, which keeps the checkbox column narrow and centred.
    Grid_Columns.IsFileImport = New GridColumn(ExchangeRateSourceSilo.Fields.ISFILEIMPORT, ColumnType.CheckBox, "Daily Exchange Rate" & vbCrLf & "File Import?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullUnlock, False, False, True, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' ReadOnlyAccess lets users see who last changed the row without being able to edit the value.
    Grid_Columns.LastUpdatedText = New GridColumn(ExchangeRateSourceSilo.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 26, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The delete column is pinned right with the caption "X", so it stays at the row's far edge.
    Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.DeleteButton, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.FullUnlock, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Grid_Columns must already hold every column at this point, because only its type is passed
    ' here.
    Grid = New Grid("Grid", GetType(Grid_Columns), ExchangeRateSourceSilo.Fields.EXCHANGERATESOURCEID, PermissionType.FullUnlock, False, False, False, False, False, False, "Admin", True, Nothing, Nothing, Nothing, False, False)
    ' The selected tab name "Grid" matches GridTab.Name.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
    ' This has to run after Tabs is assigned on the line above.
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub

#Region " Buttons "

  Public Property GridSaveButton As Button
  Public Property GridCancelButton As Button

#End Region

#Region " Tabs "

  Public Property Tabs As TabStrip
  Public Property GridTab As Tab

#End Region

#Region " Labels "

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region " IFields Interface "

  Public Property AppScreenID As Integer? = 5838

#End Region

#Region " Grid Columns "

  ''' <summary>
  ''' The properties are Shared, so there is one set for the whole process: constructing a second
  ''' Fields replaces the columns that any earlier instance's grid type refers to.
  ''' </summary>
  Friend Structure Grid_Columns
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    Public Shared Property ExchangeRateSourceID As GridColumn
    Public Shared Property ExchangeRateSourceName As GridColumn
    Public Shared Property IsFileImport As GridColumn
    Public Shared Property LastUpdatedText As GridColumn

    Public Shared Property DeleteButton As GridColumn

  End Structure

  Public Property Grid As Grid
#End Region

End Class

End Namespace
