Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


Namespace Project_DIHKPIPerformance.Details
Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Private _HeaderPanelTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelTitleLabel() As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Get
            Return _HeaderPanelTitleLabel
        End Get
        Set(value As Controls.Labels.Label)
            _HeaderPanelTitleLabel = value
        End Set
    End Property

    Private _HeaderPanelSubTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel() As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Get
            Return _HeaderPanelSubTitleLabel
        End Get
        Set(value As Controls.Labels.Label)
            _HeaderPanelSubTitleLabel = value
        End Set
    End Property

    Private _HeaderPanelUserInfoLabel As Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel() As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        Get
            Return _HeaderPanelUserInfoLabel
        End Get
        Set(value As Controls.Labels.Label)
            _HeaderPanelUserInfoLabel = value
        End Set
    End Property

    Private _FilterPanelClearButton As Controls.Buttons.Button
    Public Property FilterPanelClearButton() As Controls.Buttons.Button
        Get
            Return _FilterPanelClearButton
        End Get
        Set(value As Controls.Buttons.Button)
            _FilterPanelClearButton = value
        End Set
    End Property

    Private _FilterPanelFilterButton As Controls.Buttons.Button
    Public Property FilterPanelFilterButton() As Controls.Buttons.Button
        Get
            Return _FilterPanelFilterButton
        End Get
        Set(value As Controls.Buttons.Button)
            _FilterPanelFilterButton = value
        End Set
    End Property

    Private _FilterPanelExpandedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelExpandedFilterLabel() As Controls.Labels.Label
        Get
            Return _FilterPanelExpandedFilterLabel
        End Get
        Set(value As Controls.Labels.Label)
            _FilterPanelExpandedFilterLabel = value
        End Set
    End Property

    Private _FilterPanelCollapsedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel() As Controls.Labels.Label
        Get
            Return _FilterPanelCollapsedFilterLabel
        End Get
        Set(value As Controls.Labels.Label)
            _FilterPanelCollapsedFilterLabel = value
        End Set
    End Property

    Private _FilterPanelCollapseButton As Controls.Buttons.Button
    Public Property FilterPanelCollapseButton() As Controls.Buttons.Button
        Get
            Return _FilterPanelCollapseButton
        End Get
        Set(value As Controls.Buttons.Button)
            _FilterPanelCollapseButton = value
        End Set
    End Property

    Private _FilterPanelExpandButton As Controls.Buttons.Button
    Public Property FilterPanelExpandButton() As Controls.Buttons.Button
        Get
            Return _FilterPanelExpandButton
        End Get
        Set(value As Controls.Buttons.Button)
            _FilterPanelExpandButton = value
        End Set
    End Property

    Private _Filter_ValidationLabel As Controls.Labels.Label
    Public Property Filter_ValidationLabel() As Controls.Labels.Label
        Get
            Return _Filter_ValidationLabel
        End Get
        Set(value As Controls.Labels.Label)
            _Filter_ValidationLabel = value
        End Set
    End Property

    Private _AppScreenID As Integer? = 4776
    Public Property AppScreenID() As Integer?
        Get
            Return _AppScreenID
        End Get
        Set(value As Integer?)
            _AppScreenID = value
        End Set
    End Property

    Private _Tabs As TabStrip
    Public Property Tabs() As TabStrip
        Get
            Return _Tabs
        End Get
        Set(value As TabStrip)
            _Tabs = value
        End Set
    End Property

    Private _Project_DIHKPIPerformanceSummaryTab As Tab
    Public Property Project_DIHKPIPerformanceSummaryTab() As Tab
        Get
            Return _Project_DIHKPIPerformanceSummaryTab
        End Get
        Set(value As Tab)
            _Project_DIHKPIPerformanceSummaryTab = value
        End Set
    End Property

    Private _Project_DIHKPIPerformanceByComplexitySummaryTab As Tab
    Public Property Project_DIHKPIPerformanceByComplexitySummaryTab() As Tab
        Get
            Return _Project_DIHKPIPerformanceByComplexitySummaryTab
        End Get
        Set(value As Tab)
            _Project_DIHKPIPerformanceByComplexitySummaryTab = value
        End Set
    End Property

    Private _Project_DIHKPIPerformanceTab As Tab
    Public Property Project_DIHKPIPerformanceTab() As Tab
        Get
            Return _Project_DIHKPIPerformanceTab
        End Get
        Set(value As Tab)
            _Project_DIHKPIPerformanceTab = value
        End Set
    End Property

    Private _ExportProject_DIHKPIPerformanceSummaryButton As Controls.Buttons.Button
    Public Property ExportProject_DIHKPIPerformanceSummaryButton() As Controls.Buttons.Button
        Get
            Return _ExportProject_DIHKPIPerformanceSummaryButton
        End Get
        Set(value As Controls.Buttons.Button)
            _ExportProject_DIHKPIPerformanceSummaryButton = value
        End Set
    End Property

    Private _ExportProject_DIHKPIPerformanceByComplexitySummaryButton As Controls.Buttons.Button
    Public Property ExportProject_DIHKPIPerformanceByComplexitySummaryButton() As Controls.Buttons.Button
        Get
            Return _ExportProject_DIHKPIPerformanceByComplexitySummaryButton
        End Get
        Set(value As Controls.Buttons.Button)
            _ExportProject_DIHKPIPerformanceByComplexitySummaryButton = value
        End Set
    End Property

    Private _ExportProject_DIHKPIPerformanceButton As Controls.Buttons.Button
    Public Property ExportProject_DIHKPIPerformanceButton() As Controls.Buttons.Button
        Get
            Return _ExportProject_DIHKPIPerformanceButton
        End Get
        Set(value As Controls.Buttons.Button)
            _ExportProject_DIHKPIPerformanceButton = value
        End Set
    End Property
    Private _DateFromFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property DateFromFilterDatePicker() As Controls.DateTimePickers.DatePicker
        Get
            Return _DateFromFilterDatePicker
        End Get
        Set(value As Controls.DateTimePickers.DatePicker)
            _DateFromFilterDatePicker = value
        End Set
    End Property
    Public Property DateFromFilterDatePicker_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _DateToFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property DateToFilterDatePicker() As Controls.DateTimePickers.DatePicker
        Get
            Return _DateToFilterDatePicker
        End Get
        Set(value As Controls.DateTimePickers.DatePicker)
            _DateToFilterDatePicker = value
        End Set
    End Property
    Public Property DateToFilterDatePicker_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _ProjectComplexityIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ProjectComplexityIDFilterComboBox() As Controls.ComboBoxes.ComboBox
        Get
            Return _ProjectComplexityIDFilterComboBox
        End Get
        Set(value As Controls.ComboBoxes.ComboBox)
            _ProjectComplexityIDFilterComboBox = value
        End Set
    End Property
    Public Property ProjectComplexityIDFilterComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _OfficeID_ServiceLineIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property OfficeID_ServiceLineIDFilterComboBox() As Controls.ComboBoxes.ComboBox
        Get
            Return _OfficeID_ServiceLineIDFilterComboBox
        End Get
        Set(value As Controls.ComboBoxes.ComboBox)
            _OfficeID_ServiceLineIDFilterComboBox = value
        End Set
    End Property
    Public Property OfficeID_ServiceLineIDFilterComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _OfficeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property OfficeIDFilterComboBox() As Controls.ComboBoxes.ComboBox
        Get
            Return _OfficeIDFilterComboBox
        End Get
        Set(value As Controls.ComboBoxes.ComboBox)
            _OfficeIDFilterComboBox = value
        End Set
    End Property
    Public Property OfficeIDFilterComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _WorkflowTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property WorkflowTypeIDFilterComboBox() As Controls.ComboBoxes.ComboBox
        Get
            Return _WorkflowTypeIDFilterComboBox
        End Get
        Set(value As Controls.ComboBoxes.ComboBox)
            _WorkflowTypeIDFilterComboBox = value
        End Set
    End Property
    Public Property WorkflowTypeIDFilterComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _HasNoParentProjectFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property HasNoParentProjectFilterCheckBox() As Controls.CheckBoxes.CheckBox
        Get
            Return _HasNoParentProjectFilterCheckBox
        End Get
        Set(value As Controls.CheckBoxes.CheckBox)
            _HasNoParentProjectFilterCheckBox = value
        End Set
    End Property
    Public Property HasNoParentProjectFilterCheckBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox() As Controls.ComboBoxes.ComboBox
        Get
            Return _Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox
        End Get
        Set(value As Controls.ComboBoxes.ComboBox)
            _Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox = value
        End Set
    End Property
    Public Property Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox() As Controls.ComboBoxes.ComboBox
        Get
            Return _Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox
        End Get
        Set(value As Controls.ComboBoxes.ComboBox)
            _Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox = value
        End Set
    End Property
    Public Property Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

    Private _Project_DIHKPIPerformanceSummaryGrid As Controls.Grids.Grid
    Public Property Project_DIHKPIPerformanceSummaryGrid() As Controls.Grids.Grid
        Get
            Return _Project_DIHKPIPerformanceSummaryGrid
        End Get
        Set(value As Controls.Grids.Grid)
            _Project_DIHKPIPerformanceSummaryGrid = value
        End Set
    End Property

    Private _Project_DIHKPIPerformanceByComplexitySummaryGrid As Controls.Grids.Grid
    Public Property Project_DIHKPIPerformanceByComplexitySummaryGrid() As Controls.Grids.Grid
        Get
            Return _Project_DIHKPIPerformanceByComplexitySummaryGrid
        End Get
        Set(value As Controls.Grids.Grid)
            _Project_DIHKPIPerformanceByComplexitySummaryGrid = value
        End Set
    End Property

    Private _Project_DIHKPIPerformanceGrid As Controls.Grids.Grid
    Public Property Project_DIHKPIPerformanceGrid() As Controls.Grids.Grid
        Get
            Return _Project_DIHKPIPerformanceGrid
        End Get
        Set(value As Controls.Grids.Grid)
            _Project_DIHKPIPerformanceGrid = value
        End Set
    End Property

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "DIH Performance"}
        HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        FilterPanelCollapseButton = New Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        Filter_ValidationLabel = New Controls.Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(&HFF, &HF7, &H5B)}

        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

        'Tabs
        Project_DIHKPIPerformanceSummaryTab = New Tab() With {.Name = "Project_DIHKPIPerformanceSummary", .Caption = "DIH Performance Summary"}
        Project_DIHKPIPerformanceSummaryTab.ControlPermissions.SecurityGroup = "Days In House Performance"
        Project_DIHKPIPerformanceByComplexitySummaryTab = New Tab() With {.Name = "Project_DIHKPIPerformanceByComplexitySummary", .Caption = "DIH Performance By Complexity Summary"}
        Project_DIHKPIPerformanceByComplexitySummaryTab.ControlPermissions.SecurityGroup = "Days In House Performance"
        Project_DIHKPIPerformanceTab = New Tab() With {.Name = "Project_DIHKPIPerformance", .Caption = "DIH Performance Breakdown"}
        Project_DIHKPIPerformanceTab.ControlPermissions.SecurityGroup = "Days In House Performance"

        ExportProject_DIHKPIPerformanceSummaryButton = New Controls.Buttons.Button() With {.Caption = "Export &DIH Performance Summary to Excel", .Name = "ExportProject_DIHKPIPerformanceSummary", .Height = 29, .IsDataAction = False}
        ExportProject_DIHKPIPerformanceSummaryButton.ControlPermissions.SecurityGroup = "Days In House Performance"
        ExportProject_DIHKPIPerformanceByComplexitySummaryButton = New Controls.Buttons.Button() With {.Caption = "E&xport DIH Performance By Complexity to Excel", .Name = "ExportProject_DIHKPIPerformanceByComplexitySummary", .Height = 29, .IsDataAction = False}
        ExportProject_DIHKPIPerformanceByComplexitySummaryButton.ControlPermissions.SecurityGroup = "Days In House Performance"
        ExportProject_DIHKPIPerformanceButton = New Controls.Buttons.Button() With {.Caption = "&Export DIH Performance Breakdown to Excel", .Name = "ExportProject_DIHKPIPerformance", .Height = 29, .IsDataAction = False}
        ExportProject_DIHKPIPerformanceButton.ControlPermissions.SecurityGroup = "Days In House Performance"

        'Filters
        DateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd MMM yyyy"}
        DateFromFilterDatePicker.IsRequired = True
        DateFromFilterDatePicker.MinValue = CDate("01/01/1900")
        DateFromFilterDatePicker.MaxValue = CDate("01/01/2050")
        DateFromFilterDatePicker.IsFilter = True
        DateFromFilterDatePicker.Height = 23
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
        DateFromFilterDatePicker_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Completed Date From: *"}
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        DateToFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd MMM yyyy"}
        DateToFilterDatePicker.IsRequired = True
        DateToFilterDatePicker.MinValue = CDate("01/01/1900")
        DateToFilterDatePicker.MaxValue = CDate("01/01/2050")
        DateToFilterDatePicker.IsFilter = True
        DateToFilterDatePicker.Height = 23
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
        DateToFilterDatePicker_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Completed Date To: *"}
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ProjectComplexityIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ProjectComplexityIDFilterComboBox"}
        ProjectComplexityIDFilterComboBox.IsFilter = True
        ProjectComplexityIDFilterComboBox.Height = 23
        ProjectComplexityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ProjectComplexityIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Complexity:"}
        ProjectComplexityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        OfficeID_ServiceLineIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "OfficeID_ServiceLineIDFilterComboBox"}
        OfficeID_ServiceLineIDFilterComboBox.IsFilter = True
        OfficeID_ServiceLineIDFilterComboBox.Height = 23
        OfficeID_ServiceLineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        OfficeID_ServiceLineIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Line of Service:"}
        OfficeID_ServiceLineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        OfficeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "OfficeIDFilterComboBox"}
        OfficeIDFilterComboBox.IsFilter = True
        OfficeIDFilterComboBox.Height = 23
        OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        OfficeIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Office:"}
        OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        WorkflowTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "WorkflowTypeIDFilterComboBox"}
        WorkflowTypeIDFilterComboBox.IsFilter = True
        WorkflowTypeIDFilterComboBox.Height = 23
        WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        WorkflowTypeIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Workflow Type:"}
        WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        HasNoParentProjectFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {.Name = "HasNoParentProjectFilterCheckBox"}
        HasNoParentProjectFilterCheckBox.IsFilter = True
        HasNoParentProjectFilterCheckBox.Height = 23
        HasNoParentProjectFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
        HasNoParentProjectFilterCheckBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Exclude Child Projects?:"}
        HasNoParentProjectFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


        Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox"}
        Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.IsFilter = True
        Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.Height = 23
        Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .Caption = "Days In House Performance:"}
        Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox"}
        Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.IsFilter = True
        Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.Height = 23
        Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .Caption = "Days In House Performance:"}
        Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        'Grid Project_DIHKPIPerformanceSummary
        Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.HASNOPARENTPROJECT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.InHouseKPIReportStatusID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.INHOUSEKPIREPORTSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.OfficeID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.OFFICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.OfficeID_ServiceLineID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.OFFICEID_SERVICELINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.ProjectComplexityID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.PROJECTCOMPLEXITYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.WorkflowTypeID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.WORKFLOWTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.InHouseKPIReportStatusName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.INHOUSEKPIREPORTSTATUSNAME, ColumnType.Text, "Days In House" & vbCrLf & "Performance", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 50, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.PostSeparator114786 = New Controls.Grids.GridColumn("PostSeparator114786", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.ProjectCount = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.PROJECTCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Projects", 60, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.ProjectPercent = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.PROJECTPERCENT, ColumnType.Numeric, "%", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.PostSeparator114785 = New Controls.Grids.GridColumn("PostSeparator114785", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.ProjectTaxYearCount = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.PROJECTTAXYEARCOUNT, ColumnType.Numeric, "No of Project" & vbCrLf & "Tax Years", 60, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.ProjectTaxYearPercent = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.PROJECTTAXYEARPERCENT, ColumnType.Numeric, "%", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
        Project_DIHKPIPerformanceSummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton = New Controls.Grids.GridColumn("PROJECT_DIHKPIPERFORMANCESUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON", ColumnType.Button, "DIH Performance By Complexity Summary >>", 280, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceSummaryGrid = New Controls.Grids.Grid("Project_DIHKPIPerformanceSummaryGrid", GetType(Project_DIHKPIPerformanceSummaryGrid_Columns), TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.Fields.INHOUSEKPIREPORTSTATUSID, PermissionType.None, False, False, False, False, False, False, "Days In House Performance", False, Nothing, Nothing, Nothing, False, False)

        'Grid Project_DIHKPIPerformanceByComplexitySummary
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.HASNOPARENTPROJECT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.InHouseKPIReportStatusID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.INHOUSEKPIREPORTSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.OfficeID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.OFFICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.OfficeID_ServiceLineID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.OFFICEID_SERVICELINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectComplexityID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTCOMPLEXITYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.WorkflowTypeID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.WORKFLOWTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectComplexityName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTCOMPLEXITYNAME, ColumnType.Text, "Complexity", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 15, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.InHouseKPIReportStatusName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.INHOUSEKPIREPORTSTATUSNAME, ColumnType.Text, "Days In House" & vbCrLf & "Performance", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 50, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.PostSeparator114900 = New Controls.Grids.GridColumn("PostSeparator114900", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectCount = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Projects", 60, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectPercent = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTPERCENT, ColumnType.Numeric, "%", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.PostSeparator114905 = New Controls.Grids.GridColumn("PostSeparator114905", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectTaxYearCount = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTTAXYEARCOUNT, ColumnType.Numeric, "No of Project" & vbCrLf & "Tax Years", 60, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectTaxYearPercent = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTTAXYEARPERCENT, ColumnType.Numeric, "%", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton = New Controls.Grids.GridColumn("PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON", ColumnType.Button, "DIH Performance Breakdown >>", 200, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceByComplexitySummaryGrid = New Controls.Grids.Grid("Project_DIHKPIPerformanceByComplexitySummaryGrid", GetType(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns), TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTCOMPLEXITYID, PermissionType.None, False, False, False, False, False, False, "Days In House Performance", False, Nothing, Nothing, Nothing, False, False)

        'Grid Project_DIHKPIPerformance
        Project_DIHKPIPerformanceGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.HASNOPARENTPROJECT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.InHouseKPIReportStatusID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.INHOUSEKPIREPORTSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.OfficeID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.OFFICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.OfficeID_ServiceLineID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.OFFICEID_SERVICELINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.ProjectComplexityID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.PROJECTCOMPLEXITYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.ProjectID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.PROJECTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.WorkflowTypeID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.WORKFLOWTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.ProjectFullName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.PROJECTFULLNAME, ColumnType.Text, "Project", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 220, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.ProjectComplexityName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.PROJECTCOMPLEXITYNAME, ColumnType.Text, "Complexity", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 15, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.OfficeID_ServiceLineName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.OFFICEID_SERVICELINENAME, ColumnType.Text, "Line of" & vbCrLf & "Service", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 25, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.OfficeName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.OFFICENAME, ColumnType.Text, "Office", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 25, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.WorkflowTypeName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.WORKFLOWTYPENAME, ColumnType.Text, "Workflow" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 15, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.TaxYearCount = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.TAXYEARCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Tax Years", 60, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Project_DIHKPIPerformanceGrid_Columns.CompletedDate = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.COMPLETEDDATE, ColumnType.Text, "Completed" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Project_DIHKPIPerformanceGrid_Columns.HasParentProject = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.HASPARENTPROJECT, ColumnType.CheckBox, "Child" & vbCrLf & "Project?", 60, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.PostSeparator114980 = New Controls.Grids.GridColumn("PostSeparator114980", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.InHouseDays = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.INHOUSEDAYS, ColumnType.Numeric, "Days In House", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Project_DIHKPIPerformanceGrid_Columns.InHouseKPIDays = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.INHOUSEKPIDAYS, ColumnType.Numeric, "Days In House" & vbCrLf & "KPI Target", 60, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Project_DIHKPIPerformanceGrid_Columns.InHouseKPIReportStatusName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.INHOUSEKPIREPORTSTATUSNAME, ColumnType.Text, "Days In House" & vbCrLf & "Performance", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 50, Nothing, Nothing, "Days In House Performance", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid_Columns.EditProjectButton = New Controls.Grids.GridColumn("PROJECT_DIHKPIPERFORMANCEGRID_EDITPROJECTBUTTON", ColumnType.Button, "Project Details >>", 134, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Project_DIHKPIPerformanceGrid = New Controls.Grids.Grid("Project_DIHKPIPerformanceGrid", GetType(Project_DIHKPIPerformanceGrid_Columns), TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.Fields.PROJECTID, PermissionType.None, False, False, False, False, False, False, "Days In House Performance", False, Nothing, Nothing, Nothing, False, False)

        Tabs = New TabStrip(New List(Of Tab)({Project_DIHKPIPerformanceSummaryTab, Project_DIHKPIPerformanceByComplexitySummaryTab, Project_DIHKPIPerformanceTab}), "Project_DIHKPIPerformanceSummary")
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    Friend Structure Project_DIHKPIPerformanceSummaryGrid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        Public Shared Property HasNoParentProject As Controls.Grids.GridColumn
        Public Shared Property InHouseKPIReportStatusID As Controls.Grids.GridColumn
        Public Shared Property OfficeID As Controls.Grids.GridColumn
        Public Shared Property OfficeID_ServiceLineID As Controls.Grids.GridColumn
        Public Shared Property ProjectComplexityID As Controls.Grids.GridColumn
        Public Shared Property WorkflowTypeID As Controls.Grids.GridColumn
        Public Shared Property InHouseKPIReportStatusName As Controls.Grids.GridColumn
        Public Shared Property PostSeparator114786 As Controls.Grids.GridColumn
        Public Shared Property ProjectCount As Controls.Grids.GridColumn
        Public Shared Property ProjectPercent As Controls.Grids.GridColumn
        Public Shared Property PostSeparator114785 As Controls.Grids.GridColumn
        Public Shared Property ProjectTaxYearCount As Controls.Grids.GridColumn
        Public Shared Property ProjectTaxYearPercent As Controls.Grids.GridColumn
        Public Shared Property ViewProject_DIHKPIPerformanceButton As Controls.Grids.GridColumn
    End Structure

    Friend Structure Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        Public Shared Property HasNoParentProject As Controls.Grids.GridColumn
        Public Shared Property InHouseKPIReportStatusID As Controls.Grids.GridColumn
        Public Shared Property OfficeID As Controls.Grids.GridColumn
        Public Shared Property OfficeID_ServiceLineID As Controls.Grids.GridColumn
        Public Shared Property ProjectComplexityID As Controls.Grids.GridColumn
        Public Shared Property WorkflowTypeID As Controls.Grids.GridColumn
        Public Shared Property ProjectComplexityName As Controls.Grids.GridColumn
        Public Shared Property InHouseKPIReportStatusName As Controls.Grids.GridColumn
        Public Shared Property PostSeparator114900 As Controls.Grids.GridColumn
        Public Shared Property ProjectCount As Controls.Grids.GridColumn
        Public Shared Property ProjectPercent As Controls.Grids.GridColumn
        Public Shared Property PostSeparator114905 As Controls.Grids.GridColumn
        Public Shared Property ProjectTaxYearCount As Controls.Grids.GridColumn
        Public Shared Property ProjectTaxYearPercent As Controls.Grids.GridColumn
        Public Shared Property ViewProject_DIHKPIPerformanceButton As Controls.Grids.GridColumn
    End Structure

    Friend Structure Project_DIHKPIPerformanceGrid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        Public Shared Property HasNoParentProject As Controls.Grids.GridColumn
        Public Shared Property InHouseKPIReportStatusID As Controls.Grids.GridColumn
        Public Shared Property OfficeID As Controls.Grids.GridColumn
        Public Shared Property OfficeID_ServiceLineID As Controls.Grids.GridColumn
        Public Shared Property ProjectComplexityID As Controls.Grids.GridColumn
        Public Shared Property ProjectID As Controls.Grids.GridColumn
        Public Shared Property WorkflowTypeID As Controls.Grids.GridColumn
        Public Shared Property ProjectFullName As Controls.Grids.GridColumn
        Public Shared Property ProjectComplexityName As Controls.Grids.GridColumn
        Public Shared Property OfficeID_ServiceLineName As Controls.Grids.GridColumn
        Public Shared Property OfficeName As Controls.Grids.GridColumn
        Public Shared Property WorkflowTypeName As Controls.Grids.GridColumn
        Public Shared Property TaxYearCount As Controls.Grids.GridColumn
        Public Shared Property CompletedDate As Controls.Grids.GridColumn
        Public Shared Property HasParentProject As Controls.Grids.GridColumn
        Public Shared Property PostSeparator114980 As Controls.Grids.GridColumn
        Public Shared Property InHouseDays As Controls.Grids.GridColumn
        Public Shared Property InHouseKPIDays As Controls.Grids.GridColumn
        Public Shared Property InHouseKPIReportStatusName As Controls.Grids.GridColumn
        Public Shared Property EditProjectButton As Controls.Grids.GridColumn
    End Structure
End Class
End Namespace
