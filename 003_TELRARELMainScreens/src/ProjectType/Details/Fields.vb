' Builds every control, label, grid column and tab for the Project Type details screen in one
' constructor and exposes them as public properties. The constructor runs top to bottom. It stores
' the configuration, then creates the header labels, the main tab and the bottom buttons, then the
' basic-detail inputs. Next it fills the Shared column properties of two nested structures and
' passes each structure's Type to a Grid. It ends by building the TabStrip. Because the column
' definitions are Shared, every instance of the class uses one set of them, and most controls and
' columns are tied to the "Project Data Admin" security group.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids

Namespace ProjectType.Details

    ''' <summary>
    ''' Holds the screen's controls but does no layout and loads no data; the constructor only
    ''' creates and configures objects. Only the three header labels are mapped onto IFields through
    ''' Implements clauses. Everything else is an ordinary public property, so callers reach it only
    ''' through the concrete Fields type.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Declarations"

        ''' <summary>
        ''' Column catalogue for the efficiency grid. Nothing in this class creates an instance of
        ''' the structure; it only carries Shared properties, and the grid receives it as
        ''' GetType(ProjectTypeEfficiencyGrid_Columns). The constructor assigns every one of these
        ''' properties before it creates ProjectTypeEfficiencyGrid. Because the properties are
        ''' Shared, each new Fields instance replaces the column objects stored here for the whole
        ''' application domain.
        ''' </summary>
        Friend Structure ProjectTypeEfficiencyGrid_Columns

            ''' <summary>
            ''' Six bookkeeping columns named by string literals rather than by data-layer field
            ''' constants. Each is built with ColumnType.None, no caption and PermissionType.All.
            ''' The same six names appear again in ProjectTypeExtensionTypeGrid_Columns, where they
            ''' hold separate GridColumn objects.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

            ''' <summary>
            ''' Data columns named by ProjectTypeEfficiency field constants. The two ID columns get
            ''' no caption, while ProjectComplexityID, TeamRoleID and EfficiencyHours each get a
            ''' caption and the admin security group.
            ''' </summary>
            Public Shared Property ProjectTypeEfficiencyID As Grids.GridColumn
            Public Shared Property ProjectTypeID As Grids.GridColumn
            Public Shared Property ProjectComplexityID As Grids.GridColumn
            Public Shared Property TeamRoleID As Grids.GridColumn
            Public Shared Property EfficiencyHours As Grids.GridColumn

            ''' <summary>
            ''' Per-row delete column of the grid. It shares its name with the outer class's
            ''' DeleteButton property, so the constructor always qualifies it with the structure
            ''' name to keep the two apart.
            ''' </summary>
            Public Shared Property DeleteButton As Grids.GridColumn

        End Structure

        ''' <summary>
        ''' Same layout as the efficiency catalogue, with one lookup column, ExtensionTypeID, where
        ''' the efficiency catalogue has three data columns. The constructor assigns it just before
        ''' it creates ProjectTypeExtensionTypeGrid from this Type.
        ''' </summary>
        Friend Structure ProjectTypeExtensionTypeGrid_Columns

            Public Shared Property COLUMN_ISVALID As Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

            Public Shared Property ProjectTypeExtensionTypeID As Grids.GridColumn
            Public Shared Property ProjectTypeID As Grids.GridColumn
            Public Shared Property ExtensionTypeID As Grids.GridColumn

            Public Shared Property DeleteButton As Grids.GridColumn

        End Structure

#Region "Non Visible Controls"

        ''' <summary>
        ''' Configuration handed to the constructor. Being ReadOnly, it is fixed for the life of the
        ''' instance, and in this class only Tabs.UseCustomKeyHandlers reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Header Panel Controls"

        ''' <summary>
        ''' These three labels are the only members bound to IFields by Implements clauses; code
        ''' that holds the object as IFields sees them but none of the other properties.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Screen Identifier"

        ''' <summary>
        ''' Nullable screen identifier, set to a fixed value when the instance is created. Like any
        ''' auto-property it can later be reassigned or set to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4640

#End Region

#Region "Layout Tabs"

        ''' <summary>
        ''' Built last in the constructor, from a list that holds MainTab, so MainTab has to exist
        ''' before this property is assigned.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab

#End Region

#Region "Bottom Bar Controls"

        ''' <summary>
        ''' Save and Delete are both flagged IsDataAction and limited to the admin group. Cancel has
        ''' neither setting.
        ''' </summary>
        Public Property MainSaveButton As Controls.Buttons.Button
        Public Property MainCancelButton As Controls.Buttons.Button
        Public Property DeleteButton As Controls.Buttons.Button

#End Region

#Region "Basic Details Controls"

        ''' <summary>
        ''' Key of the project type being shown. It is Nothing when the object is created, and no
        ''' code in this class sets it. It is the only member in this region that is not a control
        ''' or label.
        ''' </summary>
        Public Property ProjectTypeID As Integer? = Nothing
        Public Property DefaultDueDayTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Integer-typed masked box. It has the same limits and "n0" format as
        ''' DefaultDueYearOffsetTextBox.
        ''' </summary>
        Public Property DefaultDueDayTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property DefaultDueMonthIDComboBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Required lookup combo. No items or data source are assigned to it in this class.
        ''' </summary>
        Public Property DefaultDueMonthIDComboBox As Controls.ComboBoxes.ComboBox
        Public Property DefaultDueYearOffsetTextBox_Label As Controls.Labels.Label
        Public Property DefaultDueYearOffsetTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property DefaultFilingMethodIDComboBox_Label As Controls.Labels.Label
        Public Property DefaultFilingMethodIDComboBox As Controls.ComboBoxes.ComboBox
        Public Property HasParentProjectCheckBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' CheckBox inputs set no IsRequired, and their captions carry no asterisk.
        ''' </summary>
        Public Property HasParentProjectCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsActiveCheckBox_Label As Controls.Labels.Label
        Public Property IsActiveCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsMultiYearCheckBox_Label As Controls.Labels.Label
        Public Property IsMultiYearCheckBox As Controls.CheckBoxes.CheckBox
        Public Property ProjectTypeCodeTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Free-text inputs. The code box is limited to 25 characters and the name box to 75.
        ''' </summary>
        Public Property ProjectTypeCodeTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property ProjectTypeNameTextBox_Label As Controls.Labels.Label
        Public Property ProjectTypeNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property TaxAuthorityIDComboBox_Label As Controls.Labels.Label
        Public Property TaxAuthorityIDComboBox As Controls.ComboBoxes.ComboBox

#End Region

#Region "ProjectTypeEfficiencyGrid"

        ''' <summary>
        ''' Efficiency grid, keyed by PROJECTTYPEEFFICIENCYID. It takes its columns from
        ''' ProjectTypeEfficiencyGrid_Columns.
        ''' </summary>
        Public Property ProjectTypeEfficiencyGrid As Controls.Grids.Grid
        Public Property ProjectTypeEfficiencyGrid_Label As Controls.Labels.Label

#End Region

#Region "ProjectTypeExtensionTypeGrid"

        ''' <summary>
        ''' Extension-type grid, keyed by PROJECTTYPEEXTENSIONTYPEID. It takes its columns from
        ''' ProjectTypeExtensionTypeGrid_Columns.
        ''' </summary>
        Public Property ProjectTypeExtensionTypeGrid As Controls.Grids.Grid

#End Region

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Order matters in places. _cfg is stored first, MainTab is built before Tabs, and each
        ''' grid's Shared column properties are assigned before that grid is constructed from its
        ''' structure Type. Calling the constructor again replaces the Shared columns for every
        ''' instance.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' Saved first. It is then unused until the final line passes it to
            ' Tabs.UseCustomKeyHandlers.
            _cfg = configuration

#Region "Header Panel Controls"

            ' Uses the largest header font, 14 points. Every StyleHelper.GetFont call in this file
            ' passes False, False after the size.
            HeaderPanelTitleLabel = New Controls.Labels.Label() With
                {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = System.Drawing.Color.White,
                    .Caption = "Project Type Details"
                }
            ' The subtitle gets a font and colour but no caption here, so any text it shows has to
            ' be assigned by other code.
            HeaderPanelSubTitleLabel = New Controls.Labels.Label() With
                {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = System.Drawing.Color.Yellow
                }

            ' The caption is joined once, at construction, from WFSV.CurrentUser: a user shown as
            ' A with role R gets "A - R". A later change of current user is not reflected unless
            ' Caption is reset. AutoSize is off, so TopRight alignment places the text against the
            ' right edge of the label's own bounds.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label() With
                 {
                     .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                     .AutoSize = False,
                     .Font = StyleHelper.GetFont(8.25F, False, False),
                     .ForeColor = System.Drawing.Color.White,
                     .TextAlignment = ContentAlignment.TopRight
                 }

#End Region

#Region "Main Tab"
            ' The Name "Main" matches the string passed with the tab list to the TabStrip
            ' constructor at the end, so changing one without the other breaks that match.
            MainTab = New Tab() With
                {
                    .Name = "Main",
                    .Caption = "Main Details"
                }

            ' The tab uses the same security group as the detail inputs, the grids and the data
            ' buttons.
            MainTab.ControlPermissions.SecurityGroup = "Project Data Admin"

#End Region

#Region "Bottom Bar Controls"

            ' Cancel gets a Name but no security group and no IsDataAction. Like Save, it sets
            ' DefaultTabStop to False, while Delete leaves DefaultTabStop at the button's default.
            MainCancelButton = New Controls.Buttons.Button() With
                {.Name = "CancelButton",
                 .Caption = "&Cancel",
                 .Height = 29,
                 .DefaultTabStop = False
                }

            ' IsDataAction marks Save, like Delete, as an action on data. The next line restricts
            ' it to the admin group.
            MainSaveButton = New Controls.Buttons.Button() With
                {.IsDataAction = True,
                 .Caption = "&Save",
                 .Height = 29,
                 .DefaultTabStop = False
                }
            MainSaveButton.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Screen-level delete for the whole project type. It is separate from the per-row
            ' delete columns inside the two grids.
            DeleteButton = New Controls.Buttons.Button() With
                {.Caption = "Delete Project Type",
                 .Name = "Delete",
                 .Height = 29,
                 .IsDataAction = True
                }
            DeleteButton.ControlPermissions.SecurityGroup = "Project Data Admin"

#End Region

#Region "Basic Details Controls"

            ' Range is 0 to 2000000000. The "n0" format shows no decimals and groups thousands by
            ' the current culture, so 1500 is displayed as 1,500 under en-US settings.
            DefaultDueDayTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With
                {.Name = "DefaultDueDayTextBox",
                 .IsRequired = True,
                 .MinValue = 0,
                 .MaxValue = 2000000000,
                 .MaxLength = 9,
                 .FormatString = "n0",
                 .Height = 23
                }

            ' Each detail field below pairs the admin security group with a ReadOnly design
            ' permission. RefreshState lifts it on Add and keeps the value fixed once added.
            DefaultDueDayTextBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - Default Due Day cannot be changed once added
            DefaultDueDayTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            ' A trailing asterisk appears exactly on the captions whose control has IsRequired
            ' True. Those are the seven text and combo inputs; the three check boxes do not have
            ' one.
            DefaultDueDayTextBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Default Due Day: *"
                }
            DefaultDueDayTextBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Required combo. No list is bound to it here, so other code has to supply its items
            ' before a month can be chosen.
            DefaultDueMonthIDComboBox = New Controls.ComboBoxes.ComboBox With
                {.Name = "DefaultDueMonthIDComboBox",
                 .IsRequired = True,
                 .Height = 23
                }

            DefaultDueMonthIDComboBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - Default Due Month cannot be changed once added
            DefaultDueMonthIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            DefaultDueMonthIDComboBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Month: *"
                }
            DefaultDueMonthIDComboBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Same settings as DefaultDueDayTextBox. MinValue 0 keeps the year offset from being
            ' negative.
            DefaultDueYearOffsetTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With
                {.Name = "DefaultDueYearOffsetTextBox",
                 .IsRequired = True,
                 .MinValue = 0,
                 .MaxValue = 2000000000,
                 .MaxLength = 9,
                 .FormatString = "n0",
                 .Height = 23
                }

            DefaultDueYearOffsetTextBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - Default Year OffsetType cannot be changed once added
            DefaultDueYearOffsetTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            DefaultDueYearOffsetTextBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Year Offset: *"
                }
            DefaultDueYearOffsetTextBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Required combo like the month combo. No items are assigned to it in this class.
            DefaultFilingMethodIDComboBox = New Controls.ComboBoxes.ComboBox With
                {.Name = "DefaultFilingMethodIDComboBox",
                 .IsRequired = True,
                 .Height = 23
                }

            DefaultFilingMethodIDComboBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - Default Filing Method Type cannot be changed once added
            DefaultFilingMethodIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            DefaultFilingMethodIDComboBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Default Filing Method: *"
                }
            DefaultFilingMethodIDComboBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Not required, and its caption has no asterisk. It is still secured and given the
            ' ReadOnly design permission, like the required inputs.
            HasParentProjectCheckBox = New Controls.CheckBoxes.CheckBox With
                {
                    .Name = "HasParentProjectCheckBox",
                    .Height = 23
                }
            HasParentProjectCheckBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - CanHaveParentProject cannot be changed once added
            HasParentProjectCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            HasParentProjectCheckBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Requires Parent Project?:"
                }
            HasParentProjectCheckBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Built the same way as HasParentProjectCheckBox: same height, security group and
            ' design permission.
            IsActiveCheckBox = New Controls.CheckBoxes.CheckBox With
                {
                    .Name = "IsActiveCheckBox",
                    .Height = 23
                }
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - IsActive cannot be changed once added
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            IsActiveCheckBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Active?:"
                }
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Third CheckBox input, configured the same way as the other two.
            IsMultiYearCheckBox = New Controls.CheckBoxes.CheckBox With
                {
                    .Name = "IsMultiYearCheckBox",
                    .Height = 23
                }
            IsMultiYearCheckBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - IsMultiYear cannot be changed once added
            IsMultiYearCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            IsMultiYearCheckBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "May Be Multi Year?:"
                }
            IsMultiYearCheckBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Required, limited to 25 characters. Unlike the numeric boxes, it has no mask or
            ' format string.
            ProjectTypeCodeTextBox = New Controls.TextBoxes.NonMaskedTextBox With
                {.Name = "ProjectTypeCodeTextBox",
                 .IsRequired = True,
                 .MaxLength = 25,
                 .Height = 23
                }
            ProjectTypeCodeTextBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - ProjectTypeCode cannot be changed once added
            ProjectTypeCodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            ProjectTypeCodeTextBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Project Type Code: *"
                }
            ProjectTypeCodeTextBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Required, limited to 75 characters, three times the length allowed for the code.
            ProjectTypeNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With
                {.Name = "ProjectTypeNameTextBox",
                 .IsRequired = True,
                 .MaxLength = 75,
                 .Height = 23
                }
            ProjectTypeNameTextBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - ProjectTypeName cannot be changed once added
            ProjectTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            ProjectTypeNameTextBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Project Type Name: *"
                }
            ProjectTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Last required lookup. Like the other combos, it gets no items in this class.
            TaxAuthorityIDComboBox = New Controls.ComboBoxes.ComboBox With
                {.Name = "TaxAuthorityIDComboBox",
                 .IsRequired = True,
                 .Height = 23
                }

            TaxAuthorityIDComboBox.ControlPermissions.SecurityGroup = "Project Data Admin"
            ' MT-318 ProjectType Details screen - TaxAuthority cannot be changed once added
            TaxAuthorityIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            TaxAuthorityIDComboBox_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Tax Authority: *"
                }
            TaxAuthorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Project Data Admin"

#End Region

#Region "ProjectTypeEfficiencyGrid"

            ' The six bookkeeping columns use identical arguments except for their names. The only
            ' one that differs is COLUMN_ERRORBUTTON, which passes 21 as the fourth argument and
            ' is pinned to the left.
            ProjectTypeEfficiencyGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ProjectTypeEfficiencyGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ProjectTypeEfficiencyGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The one bookkeeping column pinned left, given 21 in the fourth position where its
            ' siblings pass Nothing.
            ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.None, Nothing, 21,
                Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Both ID columns are Numeric, with no caption and PermissionType.All, the same
            ' settings as the bookkeeping columns. The user-facing columns below instead use
            ' ReadOnly together with the admin security group.
            ProjectTypeEfficiencyGrid_Columns.ProjectTypeEfficiencyID = New GridColumn(Common.DAL.Silos.ProjectTypeEfficiency.Fields.PROJECTTYPEEFFICIENCYID, ColumnType.Numeric, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ProjectTypeEfficiencyGrid_Columns.ProjectTypeID = New GridColumn(Common.DAL.Silos.ProjectTypeEfficiency.Fields.PROJECTTYPEID, ColumnType.Numeric, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' ComboBox column. Unlike the numeric columns, it passes the ProjectComplexity ID and
            ' name field constants after the alignment argument, and its third and fourth boolean
            ' flags are True.
            ProjectTypeEfficiencyGrid_Columns.ProjectComplexityID = New GridColumn(Common.DAL.Silos.ProjectTypeEfficiency.Fields.PROJECTCOMPLEXITYID, ColumnType.ComboBox, "Complexity", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
                False, False, True, True, Nothing, Nothing, Nothing, "Project Data Admin",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID,
                Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME,
                Nothing, Nothing, Nothing, Nothing)

            ' Built like the complexity column, with TeamRole ID and name constants in place of
            ' the ProjectComplexity ones.
            ProjectTypeEfficiencyGrid_Columns.TeamRoleID = New GridColumn(Common.DAL.Silos.ProjectTypeEfficiency.Fields.TEAMROLEID, ColumnType.ComboBox, "Team Role", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
                False, False, True, True, Nothing, Nothing, Nothing, "Project Data Admin",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Common.DAL.Silos.TeamRole.Fields.TEAMROLEID,
                Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME,
                Nothing, Nothing, Nothing, Nothing)

            ' The caption breaks over two lines through vbCrLf. The range runs from 0 to
            ' 100000000000.0, and the value is right-aligned. The two formats behave like this in
            ' .NET: "#####,###,###,###,##0.###" turns 1234.5 into 1,234.5 (group separators, at
            ' least one integer digit, up to three decimals), while "g3" keeps three significant
            ' digits, so 12.345 becomes 12.3 and 1234.5 becomes 1.23E+03.
            ProjectTypeEfficiencyGrid_Columns.EfficiencyHours = New GridColumn(Common.DAL.Silos.ProjectTypeEfficiency.Fields.EFFICIENCYHOURS, ColumnType.Numeric, "Efficiency" & vbCrLf & "Hours", 90,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
                False, False, False, True, Nothing, 0, 100000000000.0, "Project Data Admin",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
                Nothing, Nothing, Nothing,
                "#####,###,###,###,##0.###", "g3", Nothing)

            ' Per-row delete column captioned "X", pinned to the right, with 22 in the width
            ' position. Its name carries a grid prefix, so it differs from the extension grid's
            ' delete column, whereas the bookkeeping column names repeat across the two grids.
            ProjectTypeEfficiencyGrid_Columns.DeleteButton = New GridColumn("PROJECTTYPEEFFICIENCYGRID_DELETEBUTTON", ColumnType.DeleteButton, "X", 22,
                Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
                False, True, False, False, Nothing, Nothing, Nothing, "Project Data Admin",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Apart from the name, the column Type and the key field constant, both grids are
            ' built with identical arguments: ReadOnly permission, six False flags, the admin
            ' group, then True, three Nothing, False and True.
            ProjectTypeEfficiencyGrid = New Controls.Grids.Grid("ProjectTypeEfficiencyGrid",
                                                               GetType(ProjectTypeEfficiencyGrid_Columns),
                                                               Common.DAL.Silos.ProjectTypeEfficiency.Fields.PROJECTTYPEEFFICIENCYID,
                                                               RalnoRo.WinForms.Security.PermissionType.ReadOnly,
                                                               False,
                                                               False,
                                                               False,
                                                               False,
                                                               False,
                                                               False,
                                                               "Project Data Admin",
                                                               True,
                                                               Nothing,
                                                               Nothing,
                                                               Nothing,
                                                               False,
                                                               True)


            ' Caption label for the efficiency grid. Unlike the detail-field labels, it is
            ' assigned no security group.
            ProjectTypeEfficiencyGrid_Label = New Controls.Labels.Label() With
                {
                    .Caption = "Efficiency Hours:"
                }

#End Region

#Region "ProjectTypeExtensionTypeGrid"

            ' New GridColumn objects with the same names and arguments as the efficiency
            ' bookkeeping set. They are stored in the extension structure, so the two grids do not
            ' share column instances.
            ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ProjectTypeExtensionTypeGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.None, Nothing, 21,
                Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.None, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' ID columns of the extension grid, built like their counterparts in the efficiency
            ' grid.
            ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID = New GridColumn(Common.DAL.Silos.ProjectTypeExtensionType.Fields.PROJECTTYPEEXTENSIONTYPEID, ColumnType.Numeric, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ProjectTypeExtensionTypeGrid_Columns.ProjectTypeID = New GridColumn(Common.DAL.Silos.ProjectTypeExtensionType.Fields.PROJECTTYPEID, ColumnType.Numeric, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.All,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The only lookup column in this grid. It passes the ExtensionType ID and name field
            ' constants, with the same flags and security group as the efficiency combo columns.
            ProjectTypeExtensionTypeGrid_Columns.ExtensionTypeID = New GridColumn(Common.DAL.Silos.ProjectTypeExtensionType.Fields.EXTENSIONTYPEID, ColumnType.ComboBox, "Extension Type", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
                False, False, True, True, Nothing, Nothing, Nothing, "Project Data Admin",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID,
                Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPENAME,
                Nothing, Nothing, Nothing, Nothing)
            ' Right-pinned delete column for extension rows, built like the efficiency grid's one
            ' apart from its name.
            ProjectTypeExtensionTypeGrid_Columns.DeleteButton = New GridColumn("PROJECTTYPEEXTENSIONTYPEGRID_DELETEBUTTON", ColumnType.DeleteButton, "X", 22,
                Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
                False, True, False, False, Nothing, Nothing, Nothing, "Project Data Admin",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Created only after every ProjectTypeExtensionTypeGrid_Columns property has been
            ' assigned above.
            ProjectTypeExtensionTypeGrid = New Controls.Grids.Grid("ProjectTypeExtensionTypeGrid",
                                                                    GetType(ProjectTypeExtensionTypeGrid_Columns),
                                                                    Common.DAL.Silos.ProjectTypeExtensionType.Fields.PROJECTTYPEEXTENSIONTYPEID,
                                                                    RalnoRo.WinForms.Security.PermissionType.ReadOnly,
                                                                    False,
                                                                    False,
                                                                    False,
                                                                    False,
                                                                    False,
                                                                    False,
                                                                    "Project Data Admin",
                                                                    True,
                                                                    Nothing,
                                                                    Nothing,
                                                                    Nothing,
                                                                    False,
                                                                    True)

#End Region

#Region "Tab Order"

            ' A single-tab strip built from a new list holding MainTab, with "Main" matching
            ' MainTab.Name.
            Tabs = New TabStrip(
                  New List(Of Tab)({MainTab}), "Main")

            ' Last step: it is the only place the stored configuration is used, and it runs after
            ' the strip exists.
            Tabs.UseCustomKeyHandlers(_cfg)

#End Region

        End Sub

#End Region

    End Class

End Namespace
