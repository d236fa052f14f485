' Builds the control definitions for a list screen that edits win screen records in a single grid
' tab. The constructor creates the header labels, the collapsible filter panel with its question
' filter combo box, the save and cancel buttons, the grid column definitions and finally the grid
' and tab strip, in that order. Column definitions live in shared properties of the nested
' Grid_Columns structure, so every Fields instance writes to the same set, and the grid is given
' that structure's type rather than a list of columns. The injected configuration is kept only to
' set up the tab strip's key handlers as the last step.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace WinScreen.List

  ''' <summary>
  ''' Implements IFields through the three header labels; the remaining properties sit outside the
  ''' interface and are filled once by the constructor.
  ''' </summary>
  Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Held from construction and, in the code shown, read only when the tab strip's custom key
    ''' handlers are set up.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ' Standard Dialog Fields
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Every instance starts with 4894; because the type is a nullable Integer, callers may also
    ''' set it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4894
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button

    Public Property QuestionIDFilterComboBox As ComboBox
    Public Property QuestionIDFilterComboBox_Label As Label

    Public Property Grid As Grid


#Region "Grid Columns"

    ''' <summary>
    ''' The properties are Shared, so there is one set of column definitions for all instances, and
    ''' constructing a second Fields replaces the columns assigned by an earlier one.
    ''' </summary>
    Friend Structure Grid_Columns
      ''' <summary>
      ''' The six COLUMN_ prefixed columns down to COLUMN_ERRORTEXT use fixed string names,
      ''' ColumnType.String and PermissionType.Hidden.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn
      ''' <summary>
      ''' SortOrder and WinScreenID are bound to the silo's field-name constants and are Numeric but
      ''' Hidden; WinScreenID's constant is also passed to the Grid constructor.
      ''' </summary>
      Public Shared Property SortOrder As GridColumn
      Public Shared Property WinScreenID As GridColumn
      Public Shared Property QuestionID As GridColumn
      Public Shared Property ScreenName As GridColumn
      Public Shared Property Caption As GridColumn
      Public Shared Property DeleteButton As GridColumn
      Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn
      Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn
    End Structure

#End Region

    Public Sub New(configuration As Configuration)

      ' Stored first, but the configuration is not read again until the constructor's last line.
      _cfg = configuration

      ' Standard Dialog Controls
      HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Win Screens"}
      ' The subtitle starts without a caption, unlike the title above it.
      HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      ' The caption is built once, at construction, from the current user, giving text shaped like
      ' "DisplayName - UserRole"; AutoSize is off, so the label keeps its assigned size and aligns
      ' its text top-right.
      HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

      FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      ' Same caption and font as the expanded label; only the vertical text orientation differs.
      FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
      ' All four filter panel buttons use a height of 29, the same as the grid's save and cancel
      ' buttons.
      FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
      FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

      ' Starts with an empty caption and a bold 8-point font; the nested CType calls only convert
      ' each byte value to Integer for the red, green and blue overload of Color.FromArgb.
      Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))}

      ' These decorative labels get PermissionType.None for design permissions, the same value
      ' later given to the filter combo box and its label.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

      ' Tabs
      GridTab = New Tab() With {.Name = "Grid", .Caption = "Win Screens"}
      ' The tab and the save button are tied to the System security group, while the cancel button
      ' is given no group.
      GridTab.ControlPermissions.SecurityGroup = "System"

      GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29}
      ' Both grid buttons have DefaultTabStop turned off.
      GridCancelButton.DefaultTabStop = False

      ' IsDataAction is set only on Save, which sets it apart from Cancel.
      GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
      GridSaveButton.DefaultTabStop = False
      GridSaveButton.ControlPermissions.SecurityGroup = "System"

      ' Filters
      QuestionIDFilterComboBox = New ComboBox() With {.Name = "QuestionIDFilterComboBox", .IsFilter = True, .Height = 23}
      ' IsFilter here and IsFilterLabel on the next label are set only on this combo box and label
      ' pair.
      QuestionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

      QuestionIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Question:"}
      QuestionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      ' Define grid columns
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Unlike the other hidden columns, the error button has 21 as its fourth argument and is
      ' pinned to the left.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.SortOrder = New GridColumn(Silos.WinScreen.Fields.SORTORDER, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.WinScreenID = New GridColumn(Silos.WinScreen.Fields.WINSCREENID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The only DropDownList column, and the only one given the QuestionSet silo's QUESTIONID and
      ' QUESTIONTEXT field names, as arguments 20 and 21; it also has True as argument 10 and
      ' "System" as argument 14.
      Grid_Columns.QuestionID = New GridColumn(Silos.WinScreen.Fields.QUESTIONID, ColumnType.DropDownList, "Question Set", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, True, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Common.DAL.Silos.QuestionSet.Fields.QUESTIONID, Common.DAL.Silos.QuestionSet.Fields.QUESTIONTEXT, Nothing, Nothing, Nothing, Nothing)
      ' ScreenName and Caption share 60 as argument 11, True as argument 10 and the System group;
      ' only their text and field constant differ.
      Grid_Columns.ScreenName = New GridColumn(Silos.WinScreen.Fields.SCREENNAME, ColumnType.String, "Win Screen Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, True, 60, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Caption = New GridColumn(Silos.WinScreen.Fields.CAPTION, ColumnType.String, "Caption", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, True, 60, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The delete column is the only one with True as argument 8; it is pinned right and has 22
      ' as its fourth argument.
      Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, False, True, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The up and down sort buttons are also pinned right with 21 as their fourth argument; the
      ' up caption comes from a character code through Convert.ToChar, while the down caption is a
      ' plain "V".
      Grid_Columns.COLUMN_SORTORDERUPBUTTON = New GridColumn("COLUMN_SORTORDERUPBUTTON", ColumnType.Button, Convert.ToChar(581), 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_SORTORDERDOWNBUTTON = New GridColumn("COLUMN_SORTORDERDOWNBUTTON", ColumnType.Button, "V", 21, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Runs after every Grid_Columns property is assigned, so the columns are already set when
      ' the grid receives only the structure's type; WinScreenID's field constant follows the type
      ' and "System" is passed as the security group.
      Grid = New Grid("Grid", GetType(Grid_Columns), Silos.WinScreen.Fields.WINSCREENID, PermissionType.None, True, False, False, False, False, False, "System", True, Nothing, Nothing, Nothing, False, False)
      ' The strip holds only GridTab, and its second argument "Grid" matches the Name given to
      ' GridTab above.
      Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")

      ' Must come after the TabStrip is created, because Tabs is Nothing until the line above;
      ' this is the only use of the stored configuration in the code shown.
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

  End Class

End Namespace
