' Builds the controls for the Question Sets list screen in one constructor: header labels, a
' single tab, Save and Cancel buttons, and a grid whose columns are held in shared properties of
' the nested Grid_Columns structure. The constructor sets every column before it creates the Grid,
' which receives the Grid_Columns type. It then wraps the one tab in a TabStrip, which takes the
' stored configuration for its key handling. Because the columns are shared, each new instance
' replaces the column objects seen by every reader of Grid_Columns. The tab, the Save button, the
' editable columns and the grid are tied to the "System" security group.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports Telerik.WinControls.UI
Imports TELRAREL.Main.Screens.QuestionSet.List.Fields.Grid_Columns
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces

Namespace QuestionSet.List
Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Configuration passed to the constructor; it is kept for the TabStrip's custom key handlers,
    ''' which receive it as the last step of construction.
    ''' </summary>
    Dim _cfg As Configuration

#Region "Declarations"
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Nullable screen identifier that starts at a fixed value; callers can reassign it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4891

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button

    Public Property Grid As Grid
#End Region

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Question Sets"}
        ' The subtitle starts without a caption, unlike the title and user-info labels.
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is computed once from the current user, so a name N and role R give "N - R";
        ' it does not follow later changes of user.
        HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        GridTab = New Tab() With {.Name = "Grid", .Caption = "Question Sets"}
        ' The tab joins the System security group; the Cancel button below is given no group.
        GridTab.ControlPermissions.SecurityGroup = "System"

        GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29S, .DefaultTabStop = False}

        ' Despite the variable name, this is the grid's Save button: it is marked as a data action
        ' and restricted to the System group before being stored in GridSaveButton.
        Dim addSetButton As New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29S, .DefaultTabStop = False}
        addSetButton.ControlPermissions.SecurityGroup = "System"
        GridSaveButton = addSetButton


        ' The first six columns are bookkeeping text columns with no header text and only Display
        ' permission, all built the same way. COLUMN_ERRORBUTTON is the one exception, taking the
        ' value 21 in the fourth argument and a left pin.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Display,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Display,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Display,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Display,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Display,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Display,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' QuestionID and SortOrder bind to QuestionSet field names as numeric columns with Display
        ' permission only.
        Grid_Columns.QuestionID = New GridColumn(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Display,
                                                 False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SortOrder = New GridColumn(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.SORTORDER, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Display,
                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The report section is an editable combo box in the System group; besides its QuestionSet
        ' REPORTSECTIONID binding, it passes the ReportSection ID and name field names.
        Grid_Columns.ReportSectionID = New GridColumn(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.REPORTSECTIONID, ColumnType.ComboBox, "Report Section", Nothing, PinnedColumnPosition.None, PermissionType.Edit,
                                                      False, False, False, True, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.ReportSection.Fields.REPORTSECTIONID, TELRAREL.Common.DAL.Silos.ReportSection.Fields.REPORTSECTIONNAME, Nothing, Nothing, Nothing, Nothing)
        ' QuestionText is the only column that sets the eleventh argument (24); like
        ' ReportSectionID, it is editable, has True in the tenth argument and belongs to the
        ' System group.
        Grid_Columns.QuestionText = New GridColumn(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONTEXT, ColumnType.Text, "Question Set", Nothing, PinnedColumnPosition.None, PermissionType.Edit,
                                                   False, False, False, True, 24, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The delete, up and down button columns are all pinned right with Edit permission; only
        ' the delete column sets the eighth argument to True and names the System group.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit,
                                                   False, True, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The up button's caption is one character converted from a numeric code, while the down
        ' button uses the letter V.
        Grid_Columns.COLUMN_SORTORDERUPBUTTON = New GridColumn("COLUMN_SORTORDERUPBUTTON", ColumnType.Button, CStr(Convert.ToChar(581)), 21, PinnedColumnPosition.Right, PermissionType.Edit,
                                                               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_SORTORDERDOWNBUTTON = New GridColumn("COLUMN_SORTORDERDOWNBUTTON", ColumnType.Button, "V", 21, PinnedColumnPosition.Right, PermissionType.Edit,
                                                                 False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid is created only after every column above is set, and receives the Grid_Columns
        ' type, the QUESTIONID field name and the System group.
        Grid = New Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONID, PermissionType.Edit, True, False, False, False, False, False, "System", True, Nothing, Nothing, Nothing, False, False)

        ' The strip holds only GridTab, and the string "Grid" matches GridTab's Name; key handlers
        ' are attached afterwards using the stored configuration.
        Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Shared properties make these column definitions a single set for the process rather than one
    ''' per Fields instance, so every run of the Fields constructor overwrites them.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property QuestionID As GridColumn
        Public Shared Property SortOrder As GridColumn
        Public Shared Property ReportSectionID As GridColumn
        Public Shared Property QuestionText As GridColumn
        Public Shared Property DeleteButton As GridColumn
        Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn
        Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn

    End Structure

End Class
End Namespace
