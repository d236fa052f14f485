' Builds every control for a list window that edits question-screen records: header labels, a
' collapsible filter panel, one tab with Save and Cancel buttons, two filter combo boxes, and a
' grid. All the work happens once, in the constructor, and in a fixed order. Columns are first
' assigned to the shared properties of the nested Grid_Columns structure. The Grid is then built
' from that structure's type. Last, the lone tab is wrapped in a TabStrip and given key handlers
' from the configuration passed in. The finished controls are exposed through properties for other
' code to place and wire, since no events are hooked up here.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports System.Windows.Forms
Namespace QuestionScreen.List
''' <summary>
''' Only the three header labels are reached through IFields; code that needs the filter, toolbar or
''' grid controls must hold a Fields reference, not just the interface.
''' </summary>
Public Class Fields
    Implements IFields

    'Control Declarations
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Header title in white at size 14; its caption is fixed in the constructor.
    ''' </summary>
    Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' No caption is set here, so the subtitle starts empty until other code fills it.
    ''' </summary>
    Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Clear and Filter are built with the same fixed height of 29 used by every button in this
    ''' class.
    ''' </summary>
    Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' The expanded and collapsed labels share the caption "Filters" and differ only in
    ''' TextOrientation, which is vertical for the collapsed panel's narrow strip.
    ''' </summary>
    Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Starts with an empty caption, so it shows nothing until other code writes a validation
    ''' message.
    ''' </summary>
    Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Nullable, but the constructor sets it before anything else and never changes it later.
    ''' </summary>
    Property AppScreenID As Integer?
    Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
    Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Property QuestionIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Property QuestionIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property WinScreenIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Property WinScreenIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Assigned only after every Grid_Columns property is filled, because the grid gets the
    ''' structure's type and not the column objects themselves.
    ''' </summary>
    Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Order matters inside this constructor: column definitions must exist before the Grid is
    ''' created, and the Grid tab must exist before the TabStrip is built around it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        'Labels
        AppScreenID = 4895
        _cfg = configuration

        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Web Screens"
        }
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = System.Drawing.Color.Yellow
        }
        ' The caption is read once, at construction, from the current user's display name and role
        ' joined by " - ". It will not follow a later change of user, and a current user must
        ' already be set when Fields is created.
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

        FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White
        }
        FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White,
            .TextOrientation = System.Windows.Forms.Orientation.Vertical
        }

        '================================================================================
        'STOP TYPING HERE.
        '
        'I swear to GAWD I will strip you of your ability to change stuff if I cop you
        'messing with it.
        '
        'Your AppScreenID is already filled in up there. This is for good reason. This
        'allows SecurityAdmin to manage your screen and it's security records based on a 
        'unique aspect of the screen that CANNOT BE CHANGED, EVER. 
        'THEREFORE:
        '
        '
        '   #####################################################################
        '   #               WHEN COPYING THIS TEMPLATE FOR A NEW SCREEN,        ##
        '   #                                                                   ###
        '   #   NEVER, EVER COPY THE APPSCREENID OF ANOTHER SCREEN!             ####
        '   #####################################################################
        '   
        '
        'If you love me, you won't change that. Ever. 
        '
        'That concludes this rant. We now return you to the ordinary diligence and 
        'attention to detail you demonstate on a regular basis instead of always
        'assuming you can just whip it together.
        '
        '================================================================================

        Dim tmpButton As RalnoRo.WinForms.Controls.Buttons.Button

        ' tmpButton is reused for each button, but every New makes a separate object. Reassigning
        ' the variable leaves the buttons already stored in properties untouched.
        tmpButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
             .Caption = "<<",
            .Height = 29
        }
        FilterPanelCollapseButton = tmpButton
        tmpButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
          .Caption = ">>",
            .Height = 29
        }
        FilterPanelExpandButton = tmpButton

        ' The ampersand in each caption marks its access key in the usual WinForms way. Clear
        ' takes L, so its key does not clash with Cancel's C on the toolbar.
        tmpButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Caption = "&Filter",
      .Height = 29
  }
        FilterPanelFilterButton = tmpButton

        tmpButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Caption = "C&lear",
      .Height = 29
  }
        FilterPanelClearButton = tmpButton

        ' Drawn in bold at size 8. Its colour is an explicit RGB value, not one of the named
        ' colours the other labels use.
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "",
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True),
      .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
  }

        ' The filter-panel labels and the filter controls further down get DesignPermissionType
        ' None. The header labels and the collapse and expand buttons keep whatever default the
        ' library gives them.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

        Dim tmpCombo As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Dim tmpLabel As RalnoRo.WinForms.Controls.Labels.Label
        'TAB 1
        GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {
            .Name = "Grid",
            .Caption = "Web Screens"
        }
        ' The tab and the Save button join the "System" security group. The Cancel button is left
        ' without one.
        GridTab.ControlPermissions.SecurityGroup = "System"

        'TOOLBAR
        tmpButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29
        }
        ' Both toolbar buttons turn off DefaultTabStop, so keyboard tabbing through the screen
        ' skips them.
        tmpButton.DefaultTabStop = False
        GridCancelButton = tmpButton

        ' Save is the only control here flagged IsDataAction. Cancel is not.
        tmpButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29
        }
        tmpButton.DefaultTabStop = False
        GridSaveButton = tmpButton
        ' Same "System" group string as the tab, the editable grid columns and the grid itself;
        ' all of them must change together if the group is renamed.
        GridSaveButton.ControlPermissions.SecurityGroup = "System"


        '================================================================================
        'STOP TYPING HERE.
        '
        'For the love of dogs :facepalm: First of all, don't put form level controls 
        'inside the Grid. :facepalm:. Unless you know what you're doing. You don't. There's 
        'a seperate designer, developed specifically to make what you want easy to do. We 
        'call it FORM CRAFTER. As you're U/I designer, you should be able to use it to 
        'build, with your eyes closed. If you need it, ask for it. We need it. 
        '================================================================================

        '====================
        'GRID FILTERS
        '====================
        tmpCombo = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "QuestionIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ' Filter combos are marked IsFilter and their labels IsFilterLabel, which pairs them for
        ' the filter panel. No items or data source are set here, so each list must be filled
        ' elsewhere.
        QuestionIDFilterComboBox = tmpCombo
        QuestionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        tmpLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Question Set:"
        }
        QuestionIDFilterComboBox_Label = tmpLabel
        QuestionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' Built the same way as the question-set filter, at height 23 and with
        ' DesignPermissionType None on both the combo and its label.
        tmpCombo = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "WinScreenIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        WinScreenIDFilterComboBox = tmpCombo
        WinScreenIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        tmpLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Win Screen:"
        }
        WinScreenIDFilterComboBox_Label = tmpLabel
        WinScreenIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        '====================
        'GRID COLUMN DECLARATIONS
        '====================
        Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", ColumnType.[String], Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The bookkeeping columns, this one and the one just before it through COLUMN_ERRORTEXT,
        ' use literal string names rather than data-layer field constants. All are String columns
        ' with PermissionType.Hidden and are not shown as data.
        Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", ColumnType.[String], Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", ColumnType.[String], Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", ColumnType.[String], Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other bookkeeping columns, this one is pinned to the left edge. It passes 21
        ' as its fourth argument, the same value as the two sort-order buttons.
        Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", ColumnType.[String], Nothing, 21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", ColumnType.[String], Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' QuestionID, QuestionScreenID and SortOrder are all ColumnType.Key and hidden. Their
        ' names come from the question-screen field constants, so renaming a database field means
        ' changing only the data-layer constant.
        Grid_Columns.QuestionID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.QUESTIONID, ColumnType.Key, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.QuestionScreenID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.QUESTIONSCREENID, ColumnType.Key, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Kept as a hidden key column; the visible up and down buttons at the end of the column
        ' list are what change the order.
        Grid_Columns.SortOrder = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.SORTORDER, ColumnType.Key, Nothing, Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Lookup column captioned "Win Screen". It stores the WinScreen WINSCREENID and shows that
        ' record's SCREENNAME, the two WinScreen field constants passed near the end of the
        ' argument list.
        Grid_Columns.WinScreenID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.WINSCREENID, ColumnType.Lookup, "Win Screen", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, True, Nothing, Nothing, Nothing, "System",
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft,
            TELRAREL.Common.DAL.Silos.WinScreen.Fields.WINSCREENID, TELRAREL.Common.DAL.Silos.WinScreen.Fields.SCREENNAME, Nothing, Nothing, Nothing, Nothing)
        ' ScreenName and Caption are the editable text columns. They pass 60 and 50 as the
        ' eleventh argument, where every other column passes Nothing.
        Grid_Columns.ScreenName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.SCREENNAME, ColumnType.[String], "Web Screen Name", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, True, 60, Nothing, Nothing, "System",
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Caption = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.CAPTION, ColumnType.[String], "Caption", Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, True, 50, Nothing, Nothing, "System",
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Checkbox columns are centred, pass False rather than Nothing in the eighteenth position,
        ' and take 60 as the fourth argument.
        Grid_Columns.IsMenuItem = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.ISMENUITEM, ColumnType.Checkbox, "Menu Item?", 60,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "System",
            ColumnSummaryType.None, Nothing, False, False, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from IsMenuItem only in its caption and in the ninth argument, which is True
        ' here and False for every other column.
        Grid_Columns.IsEditor = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.ISEDITOR, ColumnType.Checkbox, "Editor?", 60,
            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, True, False, Nothing, Nothing, Nothing, "System",
            ColumnSummaryType.None, Nothing, False, False, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Named GRID_DELETEBUTTON instead of following the COLUMN_ prefix. It is pinned right, and
        ' it is the only column whose eighth argument is True.
        Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22,
            Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, False, True, False, False, Nothing, Nothing, Nothing, "System",
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The caption is built at runtime from a character code, while the down button uses the
        ' plain letter "V". Both pinned-right buttons use the same fourth argument as the error
        ' button.
        Grid_Columns.COLUMN_SORTORDERUPBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_SORTORDERUPBUTTON", ColumnType.Button, CStr(Convert.ToChar(581)), 21,
            Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the last column assigned. After it the Grid is created with QUESTIONSCREENID as
        ' its key field and "System" as the eleventh argument. The TabStrip is then built from a
        ' one-item list holding GridTab, with "Grid" matching that tab's Name, and the
        ' configuration's key handlers are attached last.
        Grid_Columns.COLUMN_SORTORDERDOWNBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_SORTORDERDOWNBUTTON", ColumnType.Button, "V", 21,
            Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
            ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


        '====================
        'GRID DECLARATION
        '
        ' Note:  To allow the application to refresh the parent form appropriately after
        ' this  list activates, the 11th Parameter ("activateRefreshToken") MUST be set to 
        ' a unique value that does not conflict with other lists within the same parent form.
        '
        ' This is necessary only if this new screen sets REFRESHPARENTONACTIVATE = 1 in the 
        ' database for this WINSCREENID.
        '====================
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid(
            "Grid",
            GetType(Grid_Columns),
            TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.QUESTIONSCREENID,
            PermissionType.None,
            True,
            False,
            False,
            False,
            False,
            False,
            "System",
            True,
            Nothing,
            Nothing,
            Nothing,
            False,
            False
            )

        'Add all of the tabs to the TabStrip. The strip is used to store tabs, or screen pagers, into
        'a hidden Panel on the window. You can access then by key, ordinally, or any number of 
        'filters that are not needed at the moment.
        Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")

        '=================================================================================
        'You wnat to add format rules to the grid in SecText, change them there.
        '=================================================================================
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub
    ''' <summary>
    ''' Holds each column definition in a Shared property, so the values belong to the type, not to
    ''' a Fields instance. Creating a second Fields replaces them for every holder. They are all
    ''' Nothing until a Fields constructor has run.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ properties that open the structure are the hidden bookkeeping columns,
        ''' grouped apart from the data columns below.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn


        ''' <summary>
        ''' The data columns, in the same order the constructor assigns them.
        ''' </summary>
        Public Shared Property QuestionID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property QuestionScreenID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SortOrder As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property WinScreenID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ScreenName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property Caption As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsMenuItem As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsEditor As RalnoRo.WinForms.Controls.Grids.GridColumn


        ''' <summary>
        ''' The button columns, grouped last here and assigned last in the constructor; all three
        ''' are pinned right.
        ''' </summary>
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_SORTORDERUPBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_SORTORDERDOWNBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure


End Class
End Namespace
