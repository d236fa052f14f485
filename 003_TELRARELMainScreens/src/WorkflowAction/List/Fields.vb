' Builds and holds the controls for the workflow action list screen: the header labels, a
' collapsible filter panel, the command buttons, the filter inputs and an editable grid of
' workflow actions. The constructor does all the work in one pass. It creates each control and
' sets its captions, sizes and permission settings, then fills the shared column definitions in
' Grid_Columns. After that it builds the Grid from that type and wraps the single grid tab in a
' TabStrip that uses the configuration's key handlers. Editing controls and editable columns are
' tied to the "Project Data Admin" security group, while the filter controls and their labels are
' set to DoNotControl.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.DAL.Models.WorkflowAction 'Model
Imports TELRAREL.Common.DAL.Silos.WorkflowAction 'Fields
Imports TELRAREL.Common.DAL.Silos.TeamRole
Imports TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Models
Imports RalnoRo.WinForms.Layout.Details
Imports System.Collections.Generic
Namespace WorkflowAction.List
    ''' <summary>
    ''' Only the three header labels are bound to IFields members. Every other control property is
    ''' reached through the concrete Fields type.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Kept from the constructor argument. Within this class it is read only once, when the
        ''' TabStrip's custom key handlers are attached at the end of construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Header Panel Fields"
        ''' <summary>
        ''' The three header labels are the members that satisfy IFields. Renaming them or changing
        ''' their type means changing the Implements clauses too.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region
#Region "Filter Panel Fields"
        ''' <summary>
        ''' These filter panel properties are declared before the constructor, and the filter inputs
        ''' further down are declared after it. All of them are assigned inside New, so declaration
        ''' order has no effect.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' The validation label starts empty and is given a bold font and a fixed yellow tone, so
        ''' anything it later shows stands out against the panel.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label
#End Region
        ''' <summary>
        ''' A nullable screen identifier that defaults to a fixed number for every instance. Nothing
        ''' in this class changes it after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4645

        ''' <summary>
        ''' Assignment order matters here. The Grid_Columns shared properties must all be filled
        ''' before Grid is built, because Grid receives only GetType(Grid_Columns). The TabStrip can
        ''' be built only once GridTab exists.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

#Region "Instantiate Header Panel Fields"
            ' The title caption is fixed text. It uses a 14-point font in white, matching the
            ' expanded and collapsed filter labels.
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Workflow Actions"
            }

            ' The subtitle starts with no caption. Only its 12-point font and yellow colour are
            ' fixed at construction.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' The user line is built once from the current user's display name and role, joined by
            ' " - ". Changes to the current user after construction are not reflected. AutoSize is
            ' off, so TopRight alignment places the text at the right edge of whatever bounds the
            ' label is given.
            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = System.Drawing.Color.White,
                .TextAlignment = System.Drawing.ContentAlignment.TopRight
            }
#End Region
#Region "Instantiate Filter Panel Fields"
            ' The expanded and collapsed filter labels share the caption "Filters". The collapsed
            ' one differs only in drawing its text vertically, so it fits a narrow strip.
            FilterPanelExpandedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White
            }

            ' The vertical orientation comes from the WinForms Orientation enum, not from a text
            ' rotation angle.
            FilterPanelCollapsedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .TextOrientation = System.Windows.Forms.Orientation.Vertical
            }

            ' The "<<" and ">>" buttons form a collapse and expand pair for the filter panel. They
            ' share the 29-pixel height used by every button in this class.
            FilterPanelCollapseButton = New Button() With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Button() With {
                .Caption = ">>",
                .Height = 29
            }

            ' In these captions the ampersand marks the mnemonic letter, following the WinForms
            ' convention: F for Filter and l for Clear.
            FilterPanelFilterButton = New Button() With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New Button() With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' FromArgb with three arguments takes red, green and blue components and is always
            ' fully opaque.
            Filter_ValidationLabel = New Label() With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
            }

            ' These three labels carry no data and are set to DoNotControl. The filter inputs
            ' below receive the same setting.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl
#End Region

            ' The tab's Name "Grid" must match the second argument of the TabStrip constructor
            ' below.
            GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Workflow Actions"
            }
            ' Gating the only tab by "Project Data Admin" puts the whole grid area under that
            ' group, in addition to the per-control settings below.
            GridTab.ControlPermissions.SecurityGroup = "Project Data Admin"


            ' Cancel is the only grid button that neither sets IsDataAction nor has a security
            ' group. It and Save both have DefaultTabStop turned off.
            GridCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save is marked as a data action and restricted to "Project Data Admin", the same as
            ' Refresh Actions.
            GridSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            GridSaveButton.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' The explicit Name values on this button and on Export differ from the property
            ' names, so anything that looks controls up by Name must use these strings.
            WorkflowAction_RefreshButton = New Button() With {
                .Caption = "Refresh &Actions",
                .Name = "WorkflowAction_Refresh",
                .Height = 29,
                .IsDataAction = True
            }
            WorkflowAction_RefreshButton.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Export sets IsDataAction to False explicitly, unlike Save and Refresh. It is still
            ' restricted to "Project Data Admin".
            ExportReportButton = New Button() With {
                .Caption = "E&xport to Excel",
                .Name = "ExportReport",
                .Height = 29,
                .IsDataAction = False
            }
            ExportReportButton.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Workflow type is the only filter marked IsRequired, and its label caption ends in
            ' "*" to match. The status, universal and active filters are optional.
            WorkflowTypeIDFilterComboBox = New ComboBox() With {
                .Name = "WorkflowTypeIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }
            WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl
            ' Each filter control is paired with a white label flagged IsFilterLabel. The control
            ' is assigned first and its label directly after, and both get DoNotControl.
            WorkflowTypeIDFilterComboBox_Label = New Label() With {
                .IsFilterLabel = True,
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Workflow Type: *"
            }
            WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl

            ' The status filter follows the same pattern as the type filter, without IsRequired.
            WorkflowStatusIDFilterComboBox = New ComboBox() With {
                .Name = "WorkflowStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
                }
            WorkflowStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl
            WorkflowStatusIDFilterComboBox_Label = New Label() With {
                .IsFilterLabel = True,
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Current Status:"
            }
            WorkflowStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl

            ' Checkbox filters are 23 pixels high, like the combo boxes, and are not required.
            IsNotUniversalFilterCheckBox = New CheckBox() With {
                .Name = "IsNotUniversalFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }
            IsNotUniversalFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl
            IsNotUniversalFilterCheckBox_Label = New Label() With {
                .IsFilterLabel = True,
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Exclude Universal Actions?:"
                }
            IsNotUniversalFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl

            ' The active filter uses the same settings as the universal filter. The two differ
            ' only in name and caption.
            IsActiveFilterCheckBox = New CheckBox() With {
                .Name = "IsActiveFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl
            IsActiveFilterCheckBox_Label = New Label() With
            {
                .IsFilterLabel = True,
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Active Only?:"
            }
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DoNotControl

#Region "Grid Columns"
            ' The first six columns are the grid's internal bookkeeping columns: valid, changed,
            ' deleted, error flag, error button and error text. All are Text columns set to
            ' PermissionType.Hidden.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error button column is the only bookkeeping column with a number, 21, in the
            ' fourth argument, and the only one pinned left. The delete button is pinned right.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The data columns take their names from the WorkflowAction field constants, so the
            ' grid columns stay aligned with the data layer's field names rather than with string
            ' literals.
            Grid_Columns.IsNotUniversal = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.ISNOTUNIVERSAL, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.WorkflowActionID = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.WORKFLOWACTIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.WorkflowTypeID = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.WORKFLOWTYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Current Status is a ComboBox column. It takes its id and display field names from
            ' the WorkflowStatus simple list. It is the only combo column with True in the ninth
            ' argument.
            Grid_Columns.WorkflowStatusID = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.WORKFLOWSTATUSID, ColumnType.ComboBox, "Current Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.DoNotControl, False, False, True, True, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.Fields.WORKFLOWSTATUSID, TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.Fields.WORKFLOWSTATUSNAME, Nothing, Nothing, Nothing, Nothing)
            ' Each ComboBox id column is paired with a hidden name column: status with status
            ' name, new status with new status name, and team role with team role name.
            Grid_Columns.WorkflowStatusName = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.WORKFLOWSTATUSNAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The action name is the only column with a number in the eleventh argument, here 100.
            ' Like the three combo columns, it has True in the tenth argument.
            Grid_Columns.WorkflowActionName = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.WORKFLOWACTIONNAME, ColumnType.Text, "Workflow Action Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.DoNotControl, False, False, False, True, 100, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' New Status uses the same WorkflowStatus simple-list fields as Current Status, so
            ' both columns take their ids and names from the same lookup.
            Grid_Columns.AssignToWorkflowStatusID = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.ASSIGNTOWORKFLOWSTATUSID, ColumnType.ComboBox, "New Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.DoNotControl, False, False, False, True, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.Fields.WORKFLOWSTATUSID, TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.Fields.WORKFLOWSTATUSNAME, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssignToWorkflowStatusName = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.ASSIGNTOWORKFLOWSTATUSNAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' New Team Role takes its id and name fields from the TeamRole silo instead of the
            ' status list.
            Grid_Columns.AssignToTeamRoleID = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.ASSIGNTOTEAMROLEID, ColumnType.ComboBox, "New Team Role", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.DoNotControl, False, False, False, True, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLEID, TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssignToTeamRoleName = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.ASSIGNTOTEAMROLENAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The checkbox captions use vbCrLf to split the header over two lines. These columns
            ' have 60 in the fourth argument and centred alignment.
            Grid_Columns.IsReviewerQualityReq = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.ISREVIEWERQUALITYREQ, ColumnType.CheckBox, "Reviewer" & vbCrLf & "Assessment Req?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.DoNotControl, False, False, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, False, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsSignerQualityReq = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.ISSIGNERQUALITYREQ, ColumnType.CheckBox, "Signer" & vbCrLf & "Assessment Req?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.DoNotControl, False, False, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, False, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Active? matches the two assessment columns except for its caption and the True,
            ' rather than False, in the eighteenth argument.
            Grid_Columns.IsActive = New GridColumn(TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.DoNotControl, False, False, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, True, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The delete column is a Button column captioned "X". Its name is a literal rather
            ' than a field constant, and it is the only column with True in the eighth argument.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.DoNotControl, False, True, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
#End Region

            ' Grid is given the Grid_Columns type and the WorkflowAction id field name, which is
            ' the same name the hidden WorkflowActionID column is built on. It receives "Project
            ' Data Admin" as the same group string used for the buttons and the editable columns.
            Grid = New Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.WorkflowAction.Fields.WORKFLOWACTIONID, PermissionType.DoNotControl, False, False, False, False, True, False, "Project Data Admin", True, Nothing, Nothing, Nothing, False, False)

            ' The TabStrip wraps a one-element list holding GridTab. The "Grid" argument matches
            ' that tab's Name.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' Attaching the key handlers needs the stored configuration, so it runs last, after
            ' Tabs exists.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
#Region "Tab Pages"
        ''' <summary>
        ''' Tabs and GridTab are assigned only in the constructor. Replacing GridTab later would not
        ''' update the list already handed to Tabs.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
#End Region
#Region "Save/Cancel Buttons"
        ''' <summary>
        ''' Save and Cancel are grouped as the grid's edit commands. Of the two, only Save is a data
        ''' action.
        ''' </summary>
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button
#End Region
#Region "Refresh Button"
        Public Property WorkflowAction_RefreshButton As Button
#End Region
#Region "Export Button"
        Public Property ExportReportButton As Button
#End Region
#Region "Filter Panel Fields - Name, Active Status"
        ''' <summary>
        ''' The four filter inputs and their labels are paired by name, with a "_Label" suffix on
        ''' the label.
        ''' </summary>
        Public Property WorkflowTypeIDFilterComboBox As ComboBox
        Public Property WorkflowTypeIDFilterComboBox_Label As Label
        Public Property WorkflowStatusIDFilterComboBox As ComboBox
        Public Property WorkflowStatusIDFilterComboBox_Label As Label
        Public Property IsNotUniversalFilterCheckBox As CheckBox
        Public Property IsNotUniversalFilterCheckBox_Label As Label
        Public Property IsActiveFilterCheckBox As CheckBox
        Public Property IsActiveFilterCheckBox_Label As Label
#End Region

#Region "Grid Field"
        ''' <summary>
        ''' The grid is built from the column definitions in Grid_Columns and is assigned once, near
        ''' the end of the constructor.
        ''' </summary>
        Public Property Grid As Grid
        ''' <summary>
        ''' Every member is Shared, so the column definitions belong to the type, not to a Fields
        ''' instance. Each new Fields overwrites the ones set by any earlier instance.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The property names here are the ones the constructor assigns. A column added here
            ''' must also be assigned before Grid is built.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property IsNotUniversal As GridColumn
            Public Shared Property WorkflowActionID As GridColumn
            Public Shared Property WorkflowTypeID As GridColumn
            Public Shared Property WorkflowStatusID As GridColumn
            Public Shared Property WorkflowStatusName As GridColumn
            Public Shared Property WorkflowActionName As GridColumn
            Public Shared Property AssignToWorkflowStatusID As GridColumn
            Public Shared Property AssignToWorkflowStatusName As GridColumn
            Public Shared Property AssignToTeamRoleID As GridColumn
            Public Shared Property AssignToTeamRoleName As GridColumn
            Public Shared Property IsReviewerQualityReq As GridColumn
            Public Shared Property IsSignerQualityReq As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

#End Region
    End Class
End Namespace
