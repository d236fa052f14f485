' Builds every control of one export-log screen in a single constructor: the header labels, a
' collapsible filter panel with a search box, a status combo box and two date pickers, two tabs,
' and two grids. One grid lists the export log rows and the other lists related event-log rows.
' The column definitions of each grid live in shared properties of a nested structure, and the
' grid receives only that structure's type. The column properties must therefore be assigned
' before each grid is created. Because the properties are Shared, every instance of Fields writes
' the same column slots, and the last instance built wins.
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Namespace CCHTaxReturnExportLog.Details
''' <summary>
''' Only the three header labels are bound to IFields members; every other control is reached
''' through this concrete type. Properties declared without an access modifier inside a class are
''' Public in Visual Basic.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ' Header and Filter Panel Controls
    Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The four filter-panel buttons are created in the constructor with the same height of 29 as
    ''' the grid's edit-button column width. The collapse and expand buttons form a pair showing
    ''' "&lt;&lt;" and "&gt;&gt;".
    ''' </summary>
    Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' This label starts with an empty caption; nothing in this class writes to it after
    ''' construction.
    ''' </summary>
    Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The type is nullable, but the constructor always assigns it. After construction it is
    ''' Nothing only if other code clears it.
    ''' </summary>
    Public Property AppScreenID As Integer?
    ' Layout Tabs
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property EventLog_CCHTaxReturnExportTab As Tab
    ' Filter Panel Controls
    Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Property DBSearchTextFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property CCHExportStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Property CCHExportStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    ' Grids
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property EventLog_CCHTaxReturnExportGrid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Stored once in the constructor and read only at its end, where the tab strip's key handlers
    ''' are wired to it. It must be assigned before that call, which the statement order guarantees.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The statement order matters in three places. A column object must exist before another
    ''' column refers to it. All columns of a structure must be set before its grid is built. The
    ''' tabs must exist before the tab strip is made from them.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' A fixed value that every instance gets; nothing else in this class reads it.
        AppScreenID = 5506
        _cfg = configuration

        ' Init filter controls
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "CCH Tax Return Export"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption is built once, here, from the current user's display name and role joined by
        ' " - ". It will not follow a later change of user unless other code resets it. With
        ' AutoSize off and TopRight alignment, the text hugs the right edge of whatever size the
        ' layout gives the label.
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
        ' The same "Filters" caption is drawn vertically so it still reads when the filter panel
        ' is collapsed to a narrow strip.
        FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
        ' In the usual WinForms caption convention, the ampersand marks the next letter as the
        ' access key: F for Filter and L for Clear. It is not shown as text.
        FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
        ' The three-argument Color.FromArgb takes red, green and blue with full opacity, so this
        ' is red 255, green 247, blue 91.
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Only the two filter headings, the validation label and the filter inputs and their
        ' labels get an Edit design permission. The header labels and the four buttons keep
        ' whatever default the control type has.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

        ' Init layout tabs
        GridTab = New Tab() With {.Name = "Grid", .Caption = "CCH Tax Return Export"}
        ' Both tabs, the main grid, the event log grid and most visible columns carry the same
        ' group string. Changing it in one place only would split them into different groups.
        GridTab.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"

        EventLog_CCHTaxReturnExportTab = New Tab() With {.Name = "EventLog_CCHTaxReturnExport", .Caption = "Event Log"}
        EventLog_CCHTaxReturnExportTab.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"

        'Init controls
        DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        DBSearchTextFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

        ' The combo box is created empty; no items are loaded in this class.
        CCHExportStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CCHExportStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        CCHExportStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        CCHExportStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Export Status:"}
        CCHExportStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

        ' CDate parses with the current culture. Because day and month are both 01, each string
        ' means the first day of the first month whether the culture reads day or month first.
        ' This sets a range of 1900 to 2050 at the start of each year.
        DateFromFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "DateFromFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        DateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Export Date From:"}
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

        ' Shares the same format and bounds as the From picker. Nothing here forces the To date to
        ' be on or after the From date.
        DateToFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "DateToFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        DateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Export Date To:"}
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit


        ' Init Grid Columns
        Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike its five neighbours, this hidden column passes 21 in the fourth position and is
        ' pinned Left, not None.
        Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Data columns take their names from the DAL Fields constants, not literals, so they match
        ' those constants if the constants change. Identifier columns use the Numeric column type.
        Grid_Columns.CCHExportStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.CCHEXPORTSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.CLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ErrorMessage = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.ERRORMESSAGE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only CheckBox column. The edit-button column below passes this very object as its
        ' last argument, so this assignment must stay above that one.
        Grid_Columns.HasErrorOrWarningMessage = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.HASERRORORWARNINGMESSAGE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Names the same field constant the grid constructor receives as its third argument, so
        ' the hidden column and the grid's key refer to one field.
        Grid_Columns.TaxReturnExportLogID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.TAXRETURNEXPORTLOGID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxReturnID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.TAXRETURNID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Init Visible Columns
        Grid_Columns.CCHReturnID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.CCHRETURNID, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "CCH Return ID", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, 25, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.CLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, 127, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ReadyToSendToCCHText = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.READYTOSENDTOCCHTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Requested By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, 26, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortErrorMessage = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.SHORTERRORMESSAGE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Error Message", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, 103, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortWarningMessage = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.SHORTWARNINGMESSAGE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Warning Message", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, 103, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared as a Text column but given "dd MMM yyyy HH:mm" twice near the end. That pattern
        ' writes a two-digit day, an abbreviated month name, a four-digit year and 24-hour hours
        ' and minutes. vbNewLine splits the header into two lines, and the cell is centred with
        ' 140 in the fourth position.
        Grid_Columns.AddedDateTime = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.ADDEDDATETIME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Export" & vbNewLine & "Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.CCHExportStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.CCHEXPORTSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Export Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, 40, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The last argument links this button column to the HasErrorOrWarningMessage column
        ' assigned earlier. Were that assignment moved below this line, the shared property would
        ' still be Nothing here. This is the only column in Grid_Columns passing True in the
        ' seventh position and is pinned Right.
        Grid_Columns.EditCCHTaxReturnExportLogButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITCCHTAXRETURNEXPORTLOGBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasErrorOrWarningMessage)

        ' TDO Submission Details
        Dim DropDownTDOMenuItem As New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITTAXRETURNBUTTON", "TDO Submission Details >>", Nothing, "GridDropdownButton", "TDO Submissions", False, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing)

        ' Client Details
        Dim DropDownClientMenuItem As New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Client Details >>", Nothing, "GridDropdownButton", "Clients Basic Info", False, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing)

        ' The menu list order, TDO item first and client item second, is the order passed to the
        ' column. This column alone uses the group string "Universal Full Access" and is pinned
        ' Right, with 100 in the fourth position.
        Grid_Columns.GridDropdownButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GridDropdownButton", RalnoRo.WinForms.Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem) From {DropDownTDOMenuItem, DropDownClientMenuItem}, Nothing, Nothing, Nothing)

        ' The grid receives GetType(Grid_Columns), not the column objects, so the definitions can
        ' only reach it through the shared properties set above. That is why every assignment
        ' above must run first. The key argument names the same field as the hidden
        ' TaxReturnExportLogID column.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.TAXRETURNEXPORTLOGID, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, True, False, False, False, "CCH Tax Return Export Log", False, Nothing, Nothing, Nothing, False, False)

        ' EventLog_CCHTaxReturnExportGrid - Event Log grid
        ' Init Grid Columns
        EventLog_CCHTaxReturnExportGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHTaxReturnExportGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHTaxReturnExportGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHTaxReturnExportGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHTaxReturnExportGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHTaxReturnExportGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Field constants come from the EventLog DAL Fields. EVENTLOGID is also the key given to
        ' the event log grid below.
        EventLog_CCHTaxReturnExportGrid_Columns.EventLogID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnExport.Fields.EVENTLOGID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHTaxReturnExportGrid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnExport.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Init Visible Columns
        EventLog_CCHTaxReturnExportGrid_Columns.StartLocalDateTime = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnExport.Fields.STARTLOCALDATETIME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Start Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        EventLog_CCHTaxReturnExportGrid_Columns.EndLocalDateTime = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnExport.Fields.ENDLOCALDATETIME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "End Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' The standard "n0" format rounds to no decimals and inserts group separators. Under an
        ' English culture, 1234.6 shows as "1,235". The value is right-aligned under a two-line
        ' "Duration (secs)" header.
        EventLog_CCHTaxReturnExportGrid_Columns.EventSeconds = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnExport.Fields.EVENTSECONDS, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Duration" & vbNewLine & "(secs)", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' A Separator-type column pinned Right with 5 in the fourth position. Its name is a
        ' literal like the other non-data columns.
        EventLog_CCHTaxReturnExportGrid_Columns.PreSeparator122753 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator122753", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned Right like the separator and the edit button, so these three stay together on the
        ' right edge when the grid scrolls.
        EventLog_CCHTaxReturnExportGrid_Columns.CompositeEventStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Global.TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnExport.Fields.COMPOSITEEVENTSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Event Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Display, False, False, False, False, 55, Nothing, Nothing, "CCH Tax Return Export Log", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the main grid's edit button, this one uses the group string "System" and has no
        ' linked column as its last argument.
        EventLog_CCHTaxReturnExportGrid_Columns.EditEventLogButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("EVENTLOG_CCHTAXRETURNEXPORTGRID_EDITEVENTLOGBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "System", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' EventLog_CCHTaxReturnExportGrid grid
        EventLog_CCHTaxReturnExportGrid = New RalnoRo.WinForms.Controls.Grids.Grid("EventLog_CCHTaxReturnExportGrid", GetType(EventLog_CCHTaxReturnExportGrid_Columns), Global.TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnExport.Fields.EVENTLOGID, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, True, False, False, False, "CCH Tax Return Export Log", False, Nothing, Nothing, Nothing, False, False)

        ' The list gives the tab order, and the string "Grid" matches GridTab's Name set earlier
        ' in the constructor.
        Tabs = New TabStrip(New List(Of Tab)({GridTab, EventLog_CCHTaxReturnExportTab}), "Grid")
        ' Runs last so the strip already holds both tabs; it reads the configuration stored in
        ' _cfg.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Holds only Shared properties, so no instance of the structure is ever needed. The grid gets
    ''' it by type. The values are global to the application, so each call to the Fields constructor
    ''' replaces every column here, including columns an earlier Fields instance's grid was built
    ''' from.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CCHExportStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ErrorMessage As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Assigned before EditCCHTaxReturnExportLogButton because that column takes this object as
        ''' an argument.
        ''' </summary>
        Public Shared Property HasErrorOrWarningMessage As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Must name the same field as the grid's key argument; both use TAXRETURNEXPORTLOGID.
        ''' </summary>
        Public Shared Property TaxReturnExportLogID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TaxReturnID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CCHReturnID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ReadyToSendToCCHText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ShortErrorMessage As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ShortWarningMessage As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AddedDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CCHExportStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EditCCHTaxReturnExportLogButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Its literal name "GridDropdownButton" is repeated by both dropdown menu items.
        ''' </summary>
        Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure
    ''' <summary>
    ''' Same pattern as Grid_Columns, with the same shared-state rule: a second Fields instance
    ''' overwrites these columns too.
    ''' </summary>
    Friend Structure EventLog_CCHTaxReturnExportGrid_Columns
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Hidden, yet its field constant is also the event log grid's key.
        ''' </summary>
        Public Shared Property EventLogID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StartLocalDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EndLocalDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EventSeconds As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Kept with its name as declared. It is the only Separator-type column in either
        ''' structure.
        ''' </summary>
        Public Shared Property PreSeparator122753 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CompositeEventStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EditEventLogButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure
End Class
End Namespace
