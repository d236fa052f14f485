' Builds and holds every control for a screen that lists the files attached to a tax return:
' header labels, one tab, Save/Cancel/Download buttons, a drag-and-drop list box, a file-type
' combo box and a grid. All of it is created once, in the constructor, and then read through the
' public properties. The grid's columns live as Shared properties on a nested structure, and the
' grid is handed that structure's type rather than a column list. Construction order matters:
' every column must exist before the grid is built, the IsNotDataSubmission column before the
' delete column that refers to it, and MainTab before the TabStrip that wraps it.
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base.Collections
Imports RalnoRo.WinForms.Base.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturnFile.Details

    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once from the constructor argument; the only use here is handing it to the tab
        ''' strip's custom key handlers at the end of construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Property DragDropHelper As ListBoxDragDropHelper
        ''' <summary>
        ''' Starts as an empty list rather than Nothing, so callers can add to it or count it
        ''' without a null check.
        ''' </summary>
        Friend Property UpdateErrorList As List(Of String) = New List(Of String)

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Nullable, so the default can be cleared to Nothing; the fixed starting value is kept as
        ''' it stands.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4170

        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property DownloadAllButton As Button


        '=== Parameters/Lists/Filters ===
        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' These start as Nothing and stay so until assigned, so Nothing means "not set", which is
        ''' distinct from False or zero.
        ''' </summary>
        Public Property HasTaxReturnFile As Boolean? = Nothing
        Public Property TaxReturnFullName As String = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property FileRefID As Integer? = Nothing


        '=== Controls ===
        Public Property FileListBox_Label As Label
        Public Property FileListBox As ListBox
        Public Property FileSubTypeIDComboBox_Label As Label
        Public Property FileSubTypeIDComboBox As ComboBox
        Public Property TaxReturnFileGrid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Shared properties belong to the structure type, not to a Fields instance, so building a
        ''' second Fields replaces the columns for every grid that reads this type.
        ''' </summary>
        Friend Structure TaxReturnFileGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' These column names come from the TaxReturnFile.Fields constants in the data layer,
            ''' so the grid columns line up with those field names; the first four are created
            ''' hidden.
            ''' </summary>
            Public Shared Property FileRefID As GridColumn
            Public Shared Property IsNotDataSubmission As GridColumn
            Public Shared Property TaxReturnFileID As GridColumn
            Public Shared Property TaxReturnID As GridColumn

            Public Shared Property FileRefFullName As GridColumn
            Public Shared Property FileSubTypeName As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            Public Shared Property ExtOpenFileButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

        Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title gets a fixed caption, while the subtitle is created without one and left
            ' to be filled in after construction.
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "TDO Submission Files"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is joined from DisplayName and UserRole with " - " at construction time,
            ' so it is not refreshed later.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

            MainTab = New Tab() With {.Name = "Main", .Caption = "Files"}
            ' Every secured control here uses the same "TDO Submissions" group string, so renaming
            ' the group means changing each occurrence.
            MainTab.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Unlike Save and Download All, Cancel is given no security group.
            MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Save is marked as a data action; Download All below is explicitly not.
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            DownloadAllButton = New Button() With {.Caption = "Download All &Files", .Name = "DownloadAll", .Height = 29, .IsDataAction = False}
            DownloadAllButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Alpha 255 makes the full-access background colour fully opaque.
            FileListBox = New ListBox() With {.Name = "FileListBox", .FullAccessBackColor = Color.FromArgb(255, 252, 245, 229), .Height = 23}
            FileListBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The list box and the combo box are the only controls given a design permission type,
            ' both FullAccess.
            FileListBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

            FileListBox_Label = New Label() With {.Caption = "Drag/Drop Source Material to Upload:"}
            FileListBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            FileSubTypeIDComboBox = New ComboBox() With {.Name = "FileSubTypeIDComboBox", .Height = 23}
            FileSubTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            FileSubTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

            FileSubTypeIDComboBox_Label = New Label() With {.Caption = "File Type:"}
            FileSubTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The six COLUMN_* bookkeeping columns are all hidden TextBox columns named by literal
            ' strings rather than data-layer constants.
            TaxReturnFileGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxReturnFileGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxReturnFileGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxReturnFileGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only bookkeeping column pinned left and the only one with a value (21)
            ' in the fourth argument.
            TaxReturnFileGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxReturnFileGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            TaxReturnFileGrid_Columns.FileRefID = New GridColumn(Global.TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.FILEREFID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only CheckBox column; it must be assigned before DeleteButton, which
            ' takes it as its last argument.
            TaxReturnFileGrid_Columns.IsNotDataSubmission = New GridColumn(Global.TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.ISNOTDATASUBMISSION, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxReturnFileGrid_Columns.TaxReturnFileID = New GridColumn(Global.TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.TAXRETURNFILEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxReturnFileGrid_Columns.TaxReturnID = New GridColumn(Global.TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The three visible data columns are ViewOnly with captions and carry the security
            ' group; 1035, 38 and 26 are passed as given.
            TaxReturnFileGrid_Columns.FileRefFullName = New GridColumn(Global.TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.FILEREFFULLNAME, ColumnType.TextBox, "File Name", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 1035, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxReturnFileGrid_Columns.FileSubTypeName = New GridColumn(Global.TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.FILESUBTYPENAME, ColumnType.TextBox, "File Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 38, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxReturnFileGrid_Columns.LastUpdatedText = New GridColumn(Global.TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.LASTUPDATEDTEXT, ColumnType.TextBox, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 26, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both button columns are FullAccess and pinned right, and they differ in which of the
            ' boolean arguments is True.
            TaxReturnFileGrid_Columns.ExtOpenFileButton = New GridColumn("TAXRETURNFILEGRID_EXTOPENFILEBUTTON", ColumnType.Button, "View File", 75, PinnedColumnPosition.Right, PermissionType.FullAccess, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This reads TaxReturnFileGrid_Columns.IsNotDataSubmission as it stands at this
            ' moment; if it were moved above the assignment of that column, it would receive
            ' Nothing.
            TaxReturnFileGrid_Columns.DeleteButton = New GridColumn("TAXRETURNFILEGRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.FullAccess, False, True, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, TaxReturnFileGrid_Columns.IsNotDataSubmission)

            ' The grid takes the structure's type together with the TAXRETURNFILEID field name,
            ' which is also the name of the hidden TaxReturnFileID column, so it must run after
            ' every column above is assigned.
            TaxReturnFileGrid = New RalnoRo.WinForms.Controls.Grids.Grid("TaxReturnFileGrid", GetType(Fields.TaxReturnFileGrid_Columns), Global.TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.TAXRETURNFILEID, PermissionType.FullAccess, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, False)

            ' The strip holds only MainTab, and the "Main" argument matches MainTab.Name.
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
            ' The key handlers receive the configuration stored from the constructor argument.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class
End Namespace
