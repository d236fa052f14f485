' Builds the controls and grid column definitions for a project-type list screen in one
' constructor and exposes them as public properties. The constructor goes in a fixed order: header
' labels, filter panel buttons and filter inputs, the tab and action buttons, then the shared
' Grid_Columns properties. Only after every column is assigned is the Grid built, and it is handed
' the Grid_Columns type rather than column instances. The TabStrip comes last, wrapping the single
' GridTab, and only then receives the stored configuration. Because the column properties are
' Shared, each new Fields instance replaces the column definitions for all instances.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.DatePickers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common

Namespace ProjectType.List
''' <summary>
''' Only the three header labels map to IFields members; every other control is a plain public
''' property that the screen reaches through this class directly.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' The configuration is stored in _cfg but is not used until the final step, when it is passed
    ''' to the TabStrip.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(StyleHelper.FontSizes.Size14), .ForeColor = Color.White, .Caption = "Project Types"}
        HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(StyleHelper.FontSizes.Size12), .ForeColor = Color.Yellow}
        ' The caption is read once from WFSV.CurrentUser at construction and joined as
        ' "DisplayName - UserRole", so a later change of user or role is not reflected. AutoSize
        ' is off so the TopRight alignment takes effect within the label's fixed bounds.
        HeaderPanelUserInfoLabel = New Labels.Label With {.Caption = String.Concat(WFSV.CurrentUser.DisplayName, " - ", WFSV.CurrentUser.UserRole),
                                                          .AutoSize = False,
                                                          .Font = StyleHelper.GetFont(StyleHelper.FontSizes.Size8Point25),
                                                          .ForeColor = Color.White,
                                                          .TextAlignment = ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(StyleHelper.FontSizes.Size14), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(StyleHelper.FontSizes.Size14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' The collapse and expand buttons share the 29 height used by every other button created
        ' here.
        FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}
        ' The caption starts empty, so the label shows nothing until other code writes a
        ' validation message into it.
        Filter_ValidationLabel = New Labels.Label With {.Caption = "",
                                                        .Font = StyleHelper.GetFont(StyleHelper.FontSizes.Size8, True),
                                                        .ForeColor = Color.FromArgb(255, 247, 91)}
        ' Purely descriptive labels and the filter inputs get PermissionType.None, while the
        ' data-related controls below get a SecurityGroup instead.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

        ' The Name "Grid" must stay equal to the default tab name passed to the TabStrip
        ' constructor at the end.
        GridTab = New Tab With {
             .Name = "Grid",
             .Caption = "Project Types"
        }
        ' "Project Data Admin" is repeated as a literal on the tab, both buttons, the editable
        ' columns and the Grid, so renaming the group means changing every occurrence.
        GridTab.ControlPermissions.SecurityGroup = "Project Data Admin"


        ' Add is flagged IsDataAction True while Export is False, which is the only difference in
        ' how the two buttons are set up apart from caption and name.
        AddProjectTypeButton = New Buttons.Button With {.Caption = "&Add Project Type", .Name = "AddProjectType", .Height = 29, .IsDataAction = True}
        AddProjectTypeButton.ControlPermissions.SecurityGroup = "Project Data Admin"
        ExportReportButton = New Buttons.Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "Project Data Admin"

        ' Each filter input has IsFilter True and its paired label IsFilterLabel True. The Name
        ' strings repeat the property names exactly.
        TaxAuthorityIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TaxAuthorityIDFilterComboBox", .IsFilter = True, .Height = 23}
        TaxAuthorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        TaxAuthorityIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tax Authority:"}
        TaxAuthorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterExtensionTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "FilterExtensionTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        FilterExtensionTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterExtensionTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Extension Type:"}
        FilterExtensionTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        IsActiveFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
        IsActiveFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' These six Static columns carry per-row state: valid, changed, deleted and error
        ' information. Only the error button column is given a width of 21 and is pinned to the
        ' left edge.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Static)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Static)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Static)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Static)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Static, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Static)

        ' The ID fields are CoreField columns with no caption. ProjectTypeID is the same field the
        ' Grid is keyed on below.
        Grid_Columns.FilterExtensionTypeID = New GridColumn(DAL.Silos.ProjectType.Fields.FILTEREXTENSIONTYPEID, ColumnType.CoreField)
        Grid_Columns.ProjectTypeID = New GridColumn(DAL.Silos.ProjectType.Fields.PROJECTTYPEID, ColumnType.CoreField)
        Grid_Columns.TaxAuthorityID = New GridColumn(DAL.Silos.ProjectType.Fields.TAXAUTHORITYID, ColumnType.CoreField)

        ' The text columns share one pattern: editable with PermissionType.Edit, restricted to the
        ' admin group, and differing only in field, caption and one numeric argument (25, 75 or
        ' 15).
        Grid_Columns.TaxAuthorityName = New GridColumn(DAL.Silos.ProjectType.Fields.TAXAUTHORITYNAME, ColumnType.Textbox, "Tax Authority", , , PermissionType.Edit, , , , , 25, , , "Project Data Admin")
        Grid_Columns.ProjectTypeCode = New GridColumn(DAL.Silos.ProjectType.Fields.PROJECTTYPECODE, ColumnType.Textbox, "Code", , , PermissionType.Edit, , , , , 25, , , "Project Data Admin")
        Grid_Columns.ProjectTypeName = New GridColumn(DAL.Silos.ProjectType.Fields.PROJECTTYPENAME, ColumnType.Textbox, "Project Type Name", , , PermissionType.Edit, , , , , 75, , , "Project Data Admin")
        ' vbNewLine inside a caption splits the header over two lines, for example "Default" above
        ' "Filing Method".
        Grid_Columns.DefaultFilingMethodName = New GridColumn(DAL.Silos.ProjectType.Fields.DEFAULTFILINGMETHODNAME, ColumnType.Textbox, "Default" & vbNewLine & "Filing Method", , , PermissionType.Edit, , , , , 15, , , "Project Data Admin")
        ' The "n0" strings are .NET numeric format with no decimals, so a stored 15 shows as "15"
        ' and 1234.6 would show as "1,235". Right alignment suits these numbers.
        Grid_Columns.DefaultDueDay = New GridColumn(DAL.Silos.ProjectType.Fields.DEFAULTDUEDAY, ColumnType.CoreField, "Default" & vbNewLine & "Due Day", 60, , PermissionType.Edit, , , , , , , , "Project Data Admin", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
        Grid_Columns.DefaultDueMonthName = New GridColumn(DAL.Silos.ProjectType.Fields.DEFAULTDUEMONTHNAME, ColumnType.Textbox, "Default" & vbNewLine & "Due Month", , , PermissionType.Edit, , , , , 15, , , "Project Data Admin")
        Grid_Columns.DefaultDueYearOffset = New GridColumn(DAL.Silos.ProjectType.Fields.DEFAULTDUEYEAROFFSET, ColumnType.CoreField, "Default Due" & vbNewLine & "Year Offset", 60, , PermissionType.Edit, , , , , , , , "Project Data Admin", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
        ' The three CheckBox columns share width argument 60, the admin group and centred content.
        Grid_Columns.IsMultiYear = New GridColumn(DAL.Silos.ProjectType.Fields.ISMULTIYEAR, ColumnType.CheckBox, "May Be" & vbNewLine & "Multi Year?", 60, , PermissionType.Edit, , , , , , , , "Project Data Admin", , , , , ContentAlignment.MiddleCenter)
        Grid_Columns.HasParentProject = New GridColumn(DAL.Silos.ProjectType.Fields.HASPARENTPROJECT, ColumnType.CheckBox, "Requires" & vbNewLine & "Parent Project?", 60, , PermissionType.Edit, , , , , , , , "Project Data Admin", , , , , ContentAlignment.MiddleCenter)
        Grid_Columns.IsActive = New GridColumn(DAL.Silos.ProjectType.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, , PermissionType.Edit, , , , , , , , "Project Data Admin", , , , , ContentAlignment.MiddleCenter)
        ' The edit button column is pinned to the right with a ">>" caption. Unlike the data
        ' columns, it has PermissionType.None and an extra True argument.
        Grid_Columns.EditProjectTypeButton = New GridColumn("GRID_EDITPROJECTTYPEBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, True, , , , , , , "Project Data Admin")

        ' The key field passed here is PROJECTTYPEID, the same field used for the hidden
        ' ProjectTypeID column. This call must come after every Grid_Columns assignment above,
        ' since it receives only the type.
        Grid = New Grids.Grid("Grid", GetType(Grid_Columns), DAL.Silos.ProjectType.Fields.PROJECTTYPEID, PermissionType.None, False, False, False, False, True, False, "Project Data Admin", False, Nothing, Nothing, Nothing, False, False)

        ' A list holding just GridTab is wrapped, and "Grid" selects it by the Name set earlier.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Key handlers are attached only after the strip and its tab exist, using the
        ' configuration kept from the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Set once in the constructor and read only when the TabStrip is configured.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property FilterPanelClearButton As Buttons.Button
    Public Property FilterPanelFilterButton As Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As Labels.Label
    Public Property FilterPanelCollapseButton As Buttons.Button
    Public Property FilterPanelExpandButton As Buttons.Button
    Public Property Filter_ValidationLabel As Labels.Label
    ''' <summary>
    ''' The property initializer runs before the constructor body, so the value is already set when
    ''' construction finishes. Being nullable, it can later be cleared to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4641
    Public Property Tabs As TabStrip

    Public Property GridTab As Tab
    Public Property AddProjectTypeButton As Buttons.Button
    Public Property ExportReportButton As Buttons.Button
    Public Property TaxAuthorityIDFilterComboBox As ComboBoxes.ComboBox
    Public Property TaxAuthorityIDFilterComboBox_Label As Labels.Label
    Public Property FilterExtensionTypeIDFilterComboBox As ComboBoxes.ComboBox
    Public Property FilterExtensionTypeIDFilterComboBox_Label As Labels.Label
    Public Property IsActiveFilterCheckBox As CheckBoxes.CheckBox
    Public Property IsActiveFilterCheckBox_Label As Labels.Label

    Public Property Grid As Grids.Grid
    ''' <summary>
    ''' The structure holds only Shared properties and is never instantiated here. It is assigned in
    ''' full by the Fields constructor, so the last-constructed Fields defines the columns
    ''' everywhere.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' These row-state columns are assigned first in the constructor, before any data columns.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn


        ''' <summary>
        ''' Hidden identifier columns, assigned with CoreField type and no caption.
        ''' </summary>
        Public Shared Property FilterExtensionTypeID As GridColumn
        Public Shared Property ProjectTypeID As GridColumn
        Public Shared Property TaxAuthorityID As GridColumn

        ''' <summary>
        ''' The visible, editable data columns, ending with the edit button column that is pinned to
        ''' the right.
        ''' </summary>
        Public Shared Property TaxAuthorityName As GridColumn
        Public Shared Property ProjectTypeCode As GridColumn
        Public Shared Property ProjectTypeName As GridColumn
        Public Shared Property DefaultFilingMethodName As GridColumn
        Public Shared Property DefaultDueDay As GridColumn
        Public Shared Property DefaultDueMonthName As GridColumn
        Public Shared Property DefaultDueYearOffset As GridColumn
        Public Shared Property IsMultiYear As GridColumn
        Public Shared Property HasParentProject As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property EditProjectTypeButton As GridColumn

    End Structure


End Class
End Namespace
