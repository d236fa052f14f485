' Builds the controls, grid columns and tab strip for a list screen of QA expectation
' descriptions, all created once in the constructor and exposed as properties for the screen to
' place and bind. Header labels, filter-panel buttons and labels, and two filter combo boxes are
' built first, then the hidden reserved and ID columns, the visible read-only text columns and an
' edit-button column. The grid is built after every shared Grid_Columns property has been set, and
' the tab strip last, because wiring its key handlers needs the configuration stored at the start
' of the constructor.
Option Explicit On
Option Strict On

Imports RalnoRo
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.DAL.Silos
Namespace QualityDesc.List
''' <summary>
''' Only the three header label properties carry an explicit Implements clause; the other control
''' properties are plain public properties of this class.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Stored first in the constructor because the key-handler wiring at the end of the constructor
    ''' reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every control is created here, so each property already holds its object once the
    ''' constructor returns; nothing is created lazily later.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        ' The title caption is fixed, while the subtitle below gets only font and colour and no
        ' caption.
        Me.HeaderPanelTitleLabel = New Label With {
            .Font = WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "QA Expectations"
        }

        Me.HeaderPanelSubTitleLabel = New Label With {
            .Font = WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }

        ' The caption is built once from the current user's display name and role joined by " - ".
        ' A later change of user is not reflected unless the label is rebuilt. AutoSize is off so
        ' the TopRight alignment has a fixed box to align within.
        Me.HeaderPanelUserInfoLabel = New Label With {
             .Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole,
             .AutoSize = False,
             .Font = WinForms.Helpers.StyleHelper.GetFont(8.25F),
             .ForeColor = Color.White,
             .TextAlignment = ContentAlignment.TopRight
         }

        ' The same "Filters" caption appears twice: once for the expanded panel, and once
        ' vertically for the collapsed panel.
        Me.FilterPanelExpandedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White
        }

        Me.FilterPanelCollapsedFilterLabel = New Label With {
             .Caption = "Filters",
             .Font = WinForms.Helpers.StyleHelper.GetFont(14),
             .ForeColor = Color.White,
             .TextOrientation = Orientation.Vertical
         }

        ' The collapse and expand buttons come as a pair with arrow captions; all four
        ' filter-panel buttons share a height of 29.
        Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersands in these captions follow the WinForms access-key convention, marking F
        ' and L.
        Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption and a fixed yellow colour, ready to show filter validation
        ' text.
        Me.Filter_ValidationLabel = New Label With {.Caption = "", .Font = WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' These three filter-panel labels get Full design permission, as do both filter combo
        ' boxes and their labels below.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Full
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Full
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Full

        ' The tab name "Grid" must match the initial-tab name passed to the TabStrip at the end of
        ' the constructor.
        Me.GridTab = New Tab With {
            .Name = "Grid",
            .Caption = "QA Expectations"
        }
        ' The group string "QA Descriptions" is repeated on the tab, the add button, the visible
        ' columns and the grid, so renaming it means changing every copy.
        Me.GridTab.ControlPermissions.SecurityGroup = "QA Descriptions"
        ' Marked as a data action and placed in the same security group as the grid tab.
        Me.AddQualityDescButton = New Button With {
         .Caption = "&Add Expectation Desc",
         .Name = "AddQualityDesc",
         .Height = 29,
         .IsDataAction = True
     }
        Me.AddQualityDescButton.ControlPermissions.SecurityGroup = "QA Descriptions"

        ' Each filter combo box is paired with a label marked as a filter label, and both get Full
        ' design permission.
        Me.TeamRoleIDFilterComboBox = New ComboBox With {
           .Name = "TeamRoleIDFilterComboBox",
           .IsFilter = True,
           .Height = 23
       }
        Me.TeamRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Full
        Me.TeamRoleIDFilterComboBox_Label = New Label With {
            .IsFilterLabel = True,
            .ForeColor = Color.White,
            .Caption = "Team Role:"
        }
        Me.TeamRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Full

        Me.JobTitleGroupIDFilterComboBox = New ComboBox With {
           .Name = "JobTitleGroupIDFilterComboBox",
           .IsFilter = True,
           .Height = 23
       }
        Me.JobTitleGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Full
        Me.JobTitleGroupIDFilterComboBox_Label = New Label With {
            .IsFilterLabel = True,
            .ForeColor = Color.White,
            .Caption = "Job Title Peer Group:"
        }
        Me.JobTitleGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Full

        ' The six reserved columns share identical arguments apart from their name, except
        ' COLUMN_ERRORBUTTON: all are String columns with Hide permission.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other reserved columns only in its fourth argument (21 instead of
        ' Nothing) and in being pinned Left rather than unpinned.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The three ID columns take their names from the data-layer field constants and are
        ' Integer columns with Hide permission, so they hold keys without showing them.
        Grid_Columns.JobTitleGroupID = New GridColumn(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.JOBTITLEGROUPID, ColumnType.Integer, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.QualityDescID = New GridColumn(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.QUALITYDESCID, ColumnType.Integer, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TeamRoleID = New GridColumn(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.TEAMROLEID, ColumnType.Integer, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hide,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible columns are ReadOnly and carry a number in the eleventh argument: 25 here,
        ' 35 for the peer group, and 103 for each of the three descriptions.
        Grid_Columns.TeamRoleName = New GridColumn(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.TEAMROLENAME, ColumnType.String, "Team Role", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly,
            False, False, False, False, 25, Nothing, Nothing, "QA Descriptions", ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobTitleGroupName = New GridColumn(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.JOBTITLEGROUPNAME, ColumnType.String, "Job Title Peer Group", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly,
            False, False, False, False, 35, Nothing, Nothing, "QA Descriptions", ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header text over two lines; the paper and comms columns below do the
        ' same.
        Grid_Columns.ShortWorkQualityDesc = New GridColumn(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.SHORTWORKQUALITYDESC, ColumnType.String, "Work Quality" & vbCrLf & "Description", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly,
            False, False, False, False, 103, Nothing, Nothing, "QA Descriptions", ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortPaperQualityDesc = New GridColumn(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.SHORTPAPERQUALITYDESC, ColumnType.String, "Working Papers" & vbCrLf & "Quality Description", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly,
            False, False, False, False, 103, Nothing, Nothing, "QA Descriptions", ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortCommsQualityDesc = New GridColumn(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.SHORTCOMMSQUALITYDESC, ColumnType.String, "Comms & Critical" & vbCrLf & "Thinking Description", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly,
            False, False, False, False, 103, Nothing, Nothing, "QA Descriptions", ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only column of type EditButton, with the ">>" caption and 29 as its fourth argument.
        ' It is pinned Right with Full permission and has True as its first flag, where every
        ' other column passes False.
        Grid_Columns.EditQualityDescButton = New GridColumn("GRID_EDITQUALITYDESCBUTTON",
                                                           ColumnType.EditButton,
                                                           ">>",
                                                           29,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                           WinForms.Security.PermissionType.Full,
                                                           True, False, False, False,
                                                           Nothing, Nothing, Nothing,
                                                           "QA Descriptions",
                                                           ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Built only after every Grid_Columns property has been assigned, because the grid
        ' receives the Grid_Columns type rather than column instances. QUALITYDESCID is passed as
        ' its third argument.
        Grid = New Grid("Grid",
                           GetType(Grid_Columns),
                           TELRAREL.Common.DAL.Silos.QualityDesc.Fields.QUALITYDESCID,
                           WinForms.Security.PermissionType.Full,
                           False, False, False, False, False, False,
                           "QA Descriptions",
                           False, Nothing, Nothing, Nothing, False, False)

        ' The strip holds only GridTab, and "Grid" names it as the selected tab.
        Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
        ' Relies on _cfg having been assigned at the top of this constructor; moving that
        ' assignment below this line would pass Nothing.
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)
    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Property initializers run before the constructor body, so this value is set before any
    ''' control is built. Being nullable, it can later be set to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5033

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property AddQualityDescButton As Button

    Public Property TeamRoleIDFilterComboBox As ComboBox
    Public Property TeamRoleIDFilterComboBox_Label As Label

    Public Property JobTitleGroupIDFilterComboBox As ComboBox
    Public Property JobTitleGroupIDFilterComboBox_Label As Label

    ''' <summary>
    ''' The grid's columns come from the shared properties of Grid_Columns, not from anything stored
    ''' on this instance.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' All members are Shared, so they belong to the type rather than to any Fields instance.
    ''' Constructing a second Fields object reassigns every column, and earlier instances then see
    ''' the new GridColumn objects.
    ''' </summary>
    Friend Structure Grid_Columns
        ' Reserved Grid Functionality Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Data columns follow; the order of assignments in the constructor does not have to match
        ''' the order of these declarations.
        ''' </summary>
        Public Shared Property JobTitleGroupID As GridColumn
        Public Shared Property QualityDescID As GridColumn
        Public Shared Property TeamRoleID As GridColumn
        Public Shared Property TeamRoleName As GridColumn
        Public Shared Property JobTitleGroupName As GridColumn
        Public Shared Property ShortWorkQualityDesc As GridColumn
        Public Shared Property ShortPaperQualityDesc As GridColumn
        Public Shared Property ShortCommsQualityDesc As GridColumn

        ''' <summary>
        ''' Declared apart from the data columns because it holds the row edit button rather than a
        ''' field value.
        ''' </summary>
        Public Shared Property EditQualityDescButton As GridColumn
    End Structure
End Class
End Namespace
