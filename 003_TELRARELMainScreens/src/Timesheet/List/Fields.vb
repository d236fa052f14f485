' Builds and holds every control of the timesheet list screen: header labels, a collapsible filter
' panel, one grid tab with its action buttons, the filter inputs, and the grid with its column
' definitions. All the work happens in the constructor, which creates each control with its
' caption, size and flags, then sets permission types and security groups on chosen controls one
' by one. Grid columns are written to the shared properties of the nested Grid_Columns structure
' before the Grid is created from that structure's type. The tab strip is built last and given the
' configuration passed in. Beyond the constructor the class only exposes the controls as public
' properties.
Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Timesheet.List
''' <summary>
''' Implements IFields, but only the three header labels are tied to interface members by Implements
''' clauses here; every other property is an ordinary public property.
''' </summary>
Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Constructor and Destructor "

    ''' <summary>
    ''' Configuration received by the constructor; it is kept only so it can be handed to the tab
    ''' strip's custom key handling once the tabs exist.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Builds every control in a fixed order. Most steps are independent, but two orders matter.
    ''' Each Grid_Columns property must be assigned before it is read: the edit-button column reads
    ''' IsNotMissing, and the Grid is created from the Grid_Columns type. Tabs must also exist
    ''' before UseCustomKeyHandlers is called on it. Because Grid_Columns properties are Shared,
    ''' building a second Fields instance replaces the column objects seen by every instance.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

#Region " Header Panel "

        ' The title carries a fixed caption in white at size 14, matching the two filter-panel
        ' headings created below.
        HeaderPanelTitleLabel = New Label With { _
            .Font = StyleHelper.GetFont(14, False, False), _
            .ForeColor = Color.White,
            .Caption = "Timesheets" _
        }


        ' The subtitle gets only a font and a yellow colour. No caption is assigned anywhere in
        ' this class, so its text stays at the Label default unless a caller sets Caption.
        HeaderPanelSubTitleLabel = New Label With { _
            .Font = StyleHelper.GetFont(12, False, False), _
            .ForeColor = Color.Yellow _
        }

        ' The caption is computed once, here, from the current user's display name and role joined
        ' by " - ", giving text shaped like "DisplayName - UserRole". Being a plain string
        ' assignment, it does not follow later changes to the current user. AutoSize is off, so
        ' the label keeps its assigned size and the text sits in the top-right corner of that
        ' area.
        HeaderPanelUserInfoLabel = New Label With { _
            .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, _
            .AutoSize = False, _
            .Font = StyleHelper.GetFont(8.25F, False, False), _
            .ForeColor = Color.White, _
            .TextAlignment = ContentAlignment.TopRight _
        }

#End Region

#Region " Filter Panel "

        ' Two filter headings share the caption "Filters". The expanded one reads horizontally,
        ' while the collapsed one sets TextOrientation to vertical so the word runs down the
        ' label.
        FilterPanelExpandedFilterLabel = New Label With { _
            .Caption = "Filters", _
            .Font = StyleHelper.GetFont(14, False, False), _
            .ForeColor = Color.White _
        }

        FilterPanelCollapsedFilterLabel = New Label With { _
            .Caption = "Filters", _
            .Font = StyleHelper.GetFont(14, False, False), _
            .ForeColor = Color.White, _
            .TextOrientation = Orientation.Vertical _
        }

        ' Collapse and expand use "<<" and ">>" as captions. Like the other filter-panel buttons
        ' and the grid tab's data-action buttons, they share a height of 29.
        FilterPanelCollapseButton = New Button With { _
            .Caption = "<<", _
            .Height = 29 _
        }

        FilterPanelExpandButton = New Button With { _
            .Caption = ">>", _
            .Height = 29 _
        }

        ' Filter and Clear are the panel's two action buttons. Unlike the tab's buttons, they get
        ' no Name, no IsDataAction flag and no security group here.
        FilterPanelFilterButton = New Button With { _
            .Caption = "&Filter", _
            .Height = 29 _
        }

        FilterPanelClearButton = New Button With { _
            .Caption = "C&lear", _
            .Height = 29 _
        }

        ' Starts with an empty caption, so nothing shows until text is assigned. FromArgb with
        ' three arguments sets red, green and blue at full opacity, giving a pale yellow that
        ' stands apart from the white filter labels.
        Filter_ValidationLabel = New Label With { _
            .Caption = "", _
            .Font = StyleHelper.GetFont(8, True, False), _
            .ForeColor = Color.FromArgb(255, 247, 91) _
        }

#Region " Configure Permissions on an individual basis "

        ' Only these three filter-panel labels get an explicit design permission type. The panel's
        ' buttons and the header labels are left at whatever default the control library gives
        ' them.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control

#End Region

#End Region

#Region " Tabs "

        ' The screen's single tab. Its Name "Grid" is the same literal passed as the second
        ' argument of the TabStrip below, so the two must be renamed together to stay matching.
        GridTab = New Tab With { _
            .Name = "Grid", _
            .Caption = "Timesheets" _
        }

        ' The literal "Timesheets" is repeated as the security group on this tab and on its two
        ' buttons, and is also passed to the grid and to most grid columns. All of these copies
        ' have to stay identical if the group is renamed.
        GridTab.ControlPermissions.SecurityGroup = "Timesheets"

#Region " Tabs' Data Action Buttons "

#Region " Grid Tab Data Actions "
        ' Add Timesheet is flagged as a data action while Export to Excel is not. Both get an
        ' explicit Name, which the filter-panel buttons lack.
        AddTimesheetButton = New Button With { _
            .Caption = "&Add Timesheet", _
            .Name = "AddTimesheet", _
            .Height = 29, _
            .IsDataAction = True _
        }

        ExportReportButton = New Button With { _
            .Caption = "E&xport to Excel", _
            .Name = "ExportReport", _
            .Height = 29, _
            .IsDataAction = False _
        }
#End Region

#Region " Configure Permissions on an individual basis "

        AddTimesheetButton.ControlPermissions.SecurityGroup = "Timesheets"
        ExportReportButton.ControlPermissions.SecurityGroup = "Timesheets"

#End Region

#End Region

#End Region

#Region " Filters "

#Region " Non-Selector filters "

        ' Year is the only filter marked IsRequired, and its label ends in an asterisk to match;
        ' every other filter is optional. Each filter's Name repeats its property name exactly.
        TimesheetYearFilterComboBox = New ComboBox With { _
            .Name = "TimesheetYearFilterComboBox", _
            .IsRequired = True, _
            .IsFilter = True, _
            .Height = 23 _
        }

        ' Filter labels are marked IsFilterLabel, and each is paired with the filter created just
        ' before it through the _Label suffix on its property name.
        TimesheetYearFilterComboBox_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Year: *" }

        ' Team member, timesheet type and the later combo boxes all share one shape: IsFilter set,
        ' height 23, and no IsRequired.
        TeamMemberUIDFilterComboBox = New ComboBox With { _
            .Name = "TeamMemberUIDFilterComboBox", _
            .IsFilter = True, _
            .Height = 23 _
        }

        TeamMemberUIDFilterComboBox_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Team Member:" }

        TimesheetTypeIDFilterComboBox = New ComboBox With { _
            .Name = "TimesheetTypeIDFilterComboBox", _
            .IsFilter = True, _
            .Height = 23 _
        }

        TimesheetTypeIDFilterComboBox_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Timesheet Type:" }

#End Region

#Region " Selector filters "

#Region " Client ID "

        ' The client filter is a plain text box rather than a combo box. It is given
        ' Designed_Read_Only below, a ">>" button sits beside it, and a separate nullable ClientID
        ' property is declared alongside it.
        ClientIDFilterSelector = New NonMaskedTextBox With { _
            .Name = "ClientIDFilterSelector", _
            .IsFilter = True, _
            .Height = 23 _
        }

        ClientIDFilterSelector_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Client:" }

        ' The selector button gets only a caption; it has no Name, height or permission setting in
        ' this class.
        ClientIDFilterSelector_Button = New Button With { _
            .Caption = ">>" }

#End Region

#End Region

#Region " Non-Selector filters (2) "
        ' These filters follow the client selector in creation order. Their captions use the
        ' screen's wording rather than the field names, so CostCentreID is labelled Region and
        ' LocationID is labelled Work Location.
        ProjectIDFilterComboBox = New ComboBox With { _
            .Name = "ProjectIDFilterComboBox", _
            .IsFilter = True, _
            .Height = 23 _
        }

        ProjectIDFilterComboBox_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Project:" }

        TimesheetSubTypeIDFilterComboBox = New ComboBox With { _
            .Name = "TimesheetSubTypeIDFilterComboBox", _
            .IsFilter = True, _
            .Height = 23 _
        }

        TimesheetSubTypeIDFilterComboBox_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Internal Task Type:" }

        CostCentreIDFilterComboBox = New ComboBox With { _
            .Name = "CostCentreIDFilterComboBox", _
            .IsFilter = True, _
            .Height = 23 _
        }

        CostCentreIDFilterComboBox_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Region:" }

        LocationIDFilterComboBox = New ComboBox With { _
            .Name = "LocationIDFilterComboBox", _
            .IsFilter = True, _
            .Height = 23 _
        }

        LocationIDFilterComboBox_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Work Location:" }

        OfficeIDFilterComboBox = New ComboBox With { _
            .Name = "OfficeIDFilterComboBox", _
            .IsFilter = True, _
            .Height = 23 _
        }

        OfficeIDFilterComboBox_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Office:" }

        ' Both date pickers display the day, the abbreviated month name and a four-digit year. The
        ' limits are string literals whose day and month are both 01, so they name the same dates
        ' whether read day-first or month-first.
        DateFromFilterDatePicker = New DatePicker With { _
            .Name = "DateFromFilterDatePicker", _
            .FormatString = "dd MMM yyyy", _
            .MinValue = "01/01/1900", _
            .MaxValue = "01/01/2050", _
            .IsFilter = True, _
            .Height = 23 _
        }

        DateFromFilterDatePicker_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Date From:" }

        DateToFilterDatePicker = New DatePicker With { _
            .Name = "DateToFilterDatePicker", _
            .FormatString = "dd MMM yyyy", _
            .MinValue = "01/01/1900", _
            .MaxValue = "01/01/2050", _
            .IsFilter = True, _
            .Height = 23 _
        }

        DateToFilterDatePicker_Label = New Label With { _
            .IsFilterLabel = True, _
            .ForeColor = Color.White, _
            .Caption = "Date To:" }

#End Region

#Region " Configure Permissions on an individual basis "

        ' Every filter and its label get full design control except the client selector pair,
        ' which is read-only. The selector's button is not given a permission type here.
        TimesheetYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        TimesheetYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control

        TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control

        TimesheetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        TimesheetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control

        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Designed_Read_Only
        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Read_Only

        ProjectIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        ProjectIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        TimesheetSubTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        TimesheetSubTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        CostCentreIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        CostCentreIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Designed_Full_Control

#End Region

#End Region

#Region " Grid "

#Region " Client Controlled Columns "

        ' Bookkeeping columns use literal names rather than Timesheet_List field constants. Each
        ' is a text column, Designed_Invisible and unpinned, except the error button, which is
        ' pinned left and has 21 in the fourth argument.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Identifier and flag columns are named from Timesheet_List.Fields constants, and all are
        ' Designed_Invisible. Every one is numeric except IsNotMissing, a check-box column that
        ' the edit-button column later takes as an argument.
        Grid_Columns.ClientID = New GridColumn(Timesheet_List.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CostCentreID = New GridColumn(Timesheet_List.Fields.COSTCENTREID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotMissing = New GridColumn(Timesheet_List.Fields.ISNOTMISSING, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New GridColumn(Timesheet_List.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OfficeID = New GridColumn(Timesheet_List.Fields.OFFICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProjectID = New GridColumn(Timesheet_List.Fields.PROJECTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TeamMemberUID = New GridColumn(Timesheet_List.Fields.TEAMMEMBERUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' TimesheetID uses the same field constant that is passed to the Grid constructor further
        ' down.
        Grid_Columns.TimesheetID = New GridColumn(Timesheet_List.Fields.TIMESHEETID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TimesheetSubTypeID = New GridColumn(Timesheet_List.Fields.TIMESHEETSUBTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TimesheetTypeID = New GridColumn(Timesheet_List.Fields.TIMESHEETTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TimesheetYear = New GridColumn(Timesheet_List.Fields.TIMESHEETYEAR, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(Timesheet_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Designed_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

#End Region

#Region " Server Controlled Columns "

        ' Visible data columns are Designed_Read_Only and carry the "Timesheets" literal used for
        ' security groups elsewhere. A vbNewLine inside a header splits it over two lines; for
        ' example, "Work" sits above "Location".
        Grid_Columns.LocationName = New GridColumn(Timesheet_List.Fields.LOCATIONNAME, ColumnType.Text, "Work" & vbNewLine & "Location", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 25, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.TeamMemberUserDisplayName = New GridColumn(Timesheet_List.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.Text, "Team" & vbNewLine & "Member", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 152, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.ClientName = New GridColumn(Timesheet_List.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 127, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.OfficeName = New GridColumn(Timesheet_List.Fields.OFFICENAME, ColumnType.Text, "Office", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 25, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.CostCentreName = New GridColumn(Timesheet_List.Fields.COSTCENTRENAME, ColumnType.Text, "Regions", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 50, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.TimesheetTypeName = New GridColumn(Timesheet_List.Fields.TIMESHEETTYPENAME, ColumnType.Text, "Timesheet" & vbNewLine & "Type", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 25, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.TimesheetSubTypeName = New GridColumn(Timesheet_List.Fields.TIMESHEETSUBTYPENAME, ColumnType.Text, "Internal" & vbNewLine & "Task Type", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 25, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.TimeSheetItemName = New GridColumn(Timesheet_List.Fields.TIMESHEETITEMNAME, ColumnType.Text, "Item", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 248, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The date column is a text column, yet it passes the same "dd MMM yyyy" pattern as the
        ' date filters, twice. It also has 90 in the fourth argument, where the name columns pass
        ' Nothing.
        Grid_Columns.TimesheetDate = New GridColumn(Timesheet_List.Fields.TIMESHEETDATE, ColumnType.Text, "Timesheet" & vbNewLine & "Date", 90, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

        ' Hours is the only column with a Sum summary. The custom pattern groups thousands and
        ' always shows two decimals with at least one integer digit. With a culture that uses
        ' comma and point, 1234.5 renders as 1,234.50 and 0.5 as 0.50. "n2" is the standard
        ' numeric format with the same grouping and two decimals.
        Grid_Columns.TimesheetHours = New GridColumn(Timesheet_List.Fields.TIMESHEETHOURS, ColumnType.Numeric, "Timesheet" & vbNewLine & "Hours", 90, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

        ' The added and last-updated columns are text columns with no format pattern, unlike
        ' TimesheetDate, so their values are shown as supplied.
        Grid_Columns.LocalAddedText = New GridColumn(Timesheet_List.Fields.LOCALADDEDTEXT, ColumnType.Text, "Added (Local Date/Time)", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 26, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.LocalLastUpdatedText = New GridColumn(Timesheet_List.Fields.LOCALLASTUPDATEDTEXT, ColumnType.Text, "Last Updated (Local Date/Time)", Nothing, PinnedColumnPosition.None, PermissionType.Designed_Read_Only, False, False, False, False, 26, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

#End Region

#Region " Button Columns (Client Controlled) "

        Grid_Columns.EditTimesheetButton = New GridColumn("GRID_EDITTIMESHEETBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Designed_Full_Control, True, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.IsNotMissing)

#End Region

        ' Created after every Grid_Columns property is set, the Grid receives that structure's
        ' type rather than a list of columns, together with the TIMESHEETID field name and the
        ' "Timesheets" literal.
        Grid = New Grid("Grid", GetType(Grid_Columns), Timesheet_List.Fields.TIMESHEETID, PermissionType.Designed_Full_Control, False, False, True, False, False, False, "Timesheets", False, Nothing, Nothing, Nothing, False, False)

#End Region

        ' The strip holds just the grid tab; the second argument repeats GridTab's Name.
        Tabs = New TabStrip( _
            New List(Of Tab) From { _
                GridTab
                }, _
            "Grid" _
            )

        ' This is the only use of the stored configuration. The call acts on the finished strip,
        ' so it must stay after Tabs is assigned.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

#Region " Header Panel "

    ''' <summary>
    ''' Each header label is set once in the constructor. The setters are public, so a caller can
    ''' replace a label after construction.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#Region " Filter Panel "

    ''' <summary>
    ''' Filter-panel controls built in the constructor; none of them is tied to an interface member.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label

#End Region

#Region " Role Security "

    ''' <summary>
    ''' A fixed value held as a nullable integer. Property initialisers run before the rest of the
    ''' constructor body, so it is already set while the controls are built.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4703

#End Region

#Region " Tabs "

    ''' <summary>
    ''' Assigned last in the constructor, after GridTab exists, and then given the stored
    ''' configuration.
    ''' </summary>
    Public Property Tabs As TabStrip

#Region " Grid Tab Controls "

    Public Property GridTab As Tab
    Public Property AddTimesheetButton As Button
    Public Property ExportReportButton As Button

#End Region

#End Region

#Region " Filters "

#Region " Non-Selector Filters "

    Public Property TimesheetYearFilterComboBox As ComboBox
    Public Property TimesheetYearFilterComboBox_Label As Label

    Public Property TeamMemberUIDFilterComboBox As ComboBox
    Public Property TeamMemberUIDFilterComboBox_Label As Label

    Public Property TimesheetTypeIDFilterComboBox As ComboBox
    Public Property TimesheetTypeIDFilterComboBox_Label As Label

#End Region

#Region " Selector Filters (1) "

    Public Property ClientIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' Nullable and never assigned in this class, so it stays Nothing until set from outside. It
    ''' sits beside the read-only selector text box.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As Button
    Public Property ClientIDFilterSelector_Label As Label

#End Region

#Region " Non-Selector Filters (continued) "

    Public Property ProjectIDFilterComboBox As ComboBox
    Public Property ProjectIDFilterComboBox_Label As Label
    Public Property TimesheetSubTypeIDFilterComboBox As ComboBox
    Public Property TimesheetSubTypeIDFilterComboBox_Label As Label
    Public Property CostCentreIDFilterComboBox As ComboBox
    Public Property CostCentreIDFilterComboBox_Label As Label
    Public Property LocationIDFilterComboBox As ComboBox
    Public Property LocationIDFilterComboBox_Label As Label
    Public Property OfficeIDFilterComboBox As ComboBox
    Public Property OfficeIDFilterComboBox_Label As Label
    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label
    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label

#End Region

#End Region

#Region " Grid "

    ''' <summary>
    ''' Built from the Grid_Columns type at the end of the constructor's grid section.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Never instantiated here; it only groups Shared column properties so that its Type can be
    ''' handed to the Grid. Because they are Shared, the columns belong to the type rather than to a
    ''' Fields instance, and each constructor run replaces them.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property CostCentreID As GridColumn
        Public Shared Property IsNotMissing As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property OfficeID As GridColumn
        Public Shared Property ProjectID As GridColumn
        Public Shared Property TeamMemberUID As GridColumn
        Public Shared Property TimesheetID As GridColumn
        Public Shared Property TimesheetSubTypeID As GridColumn
        Public Shared Property TimesheetTypeID As GridColumn
        Public Shared Property TimesheetYear As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property TeamMemberUserDisplayName As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property OfficeName As GridColumn
        Public Shared Property CostCentreName As GridColumn
        Public Shared Property TimesheetTypeName As GridColumn
        Public Shared Property TimesheetSubTypeName As GridColumn
        Public Shared Property TimeSheetItemName As GridColumn
        Public Shared Property TimesheetDate As GridColumn
        Public Shared Property TimesheetHours As GridColumn
        Public Shared Property LocalAddedText As GridColumn
        Public Shared Property LocalLastUpdatedText As GridColumn
        ''' <summary>
        ''' The one button column. Its column object takes IsNotMissing as an argument, so the two
        ''' must stay in step if either is renamed or removed.
        ''' </summary>
        Public Shared Property EditTimesheetButton As GridColumn
    End Structure

#End Region

End Class
End Namespace
