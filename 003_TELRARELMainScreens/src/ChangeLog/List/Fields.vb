' Builds, in a single constructor, all the controls for a change-log list screen: header labels, a
' collapsible filter panel with its buttons, five filter inputs with their labels, and a grid
' inside a one-tab strip. Each control is created, styled and given a permission setting, then
' exposed as a public property so the screen code that consumes this object can lay it out and
' wire its events. Grid column definitions live in shared properties of a nested structure; the
' constructor assigns them, and the Grid receives the structure's type rather than a list of
' columns. The Grid and the tab strip are created last because they depend on the columns and the
' tab object built above them.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports Telerik.WinControls.UI

Namespace ChangeLog.List
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Held only so it can be passed to Tabs.UseCustomKeyHandlers at the end of the
        ''' constructor; nothing else in this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The order of steps matters: labels and buttons first, then filter inputs, then every
        ''' Grid_Columns entry, and only then the Grid and TabStrip, which take
        ''' GetType(Grid_Columns) and GridTab respectively. AppScreenID already holds its
        ''' initializer value when this body runs.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White,
                .Caption = "TDO Change Log"
           }

            ' No caption is set here, unlike the title label; the subtitle text is left to
            ' whatever code uses this property.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12.0F, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is read from WFSV.CurrentUser once, at construction, so it shows the
            ' user as of when the screen was built. AutoSize is off, so the top-right alignment
            ' places the text within bounds the layout assigns.
            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The expanded and collapsed panels each get their own label with the same caption and
            ' font, so each panel state can show it independently.
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters"}
            FilterPanelExpandedFilterLabel.Font = StyleHelper.GetFont(14.0F, False, False)
            FilterPanelExpandedFilterLabel.ForeColor = Color.White

            ' Only this label gets vertical text orientation, which distinguishes the collapsed
            ' panel's label from the expanded one.
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters"}
            FilterPanelCollapsedFilterLabel.Font = StyleHelper.GetFont(14.0F, False, False)
            FilterPanelCollapsedFilterLabel.ForeColor = Color.White
            FilterPanelCollapsedFilterLabel.TextOrientation = Orientation.Vertical

            ' The collapse and expand buttons are a pair (<< and >>); all four filter-panel
            ' buttons use height 29, the same value as the edit button column width further down.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<"}
            FilterPanelCollapseButton.Height = 29

            FilterPanelExpandButton = New Button() With {.Caption = ">>"}
            FilterPanelExpandButton.Height = 29

            ' The ampersand makes F the keyboard mnemonic for this button; Clear uses L and the
            ' TDO Submission button uses B, so the three mnemonics do not collide.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter"}
            FilterPanelFilterButton.Height = 29

            FilterPanelClearButton = New Button() With {.Caption = "C&lear"}
            FilterPanelClearButton.Height = 29

            ' Starts with an empty caption and only gets text when validation fills it; it uses
            ' the smaller 8pt font with the second GetFont flag set, unlike the other labels.
            Filter_ValidationLabel = New Label() With {.Caption = ""}
            Filter_ValidationLabel.Font = StyleHelper.GetFont(8.0F, True, False)
            ' Each component is converted through Byte, so any literal outside 0 to 255 would
            ' raise an overflow at runtime rather than fail to compile.
            Filter_ValidationLabel.ForeColor = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))

            ' These three panel labels get SystemDefault, whereas the TaxReturnID filter's label
            ' and selector below use ReadOnly.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            '---------------------------------------------------------------------------------------------------
            GridTab = New Tab() With {.Name = "Grid", .Caption = "TDO Change Log"}
            ' The group name "TDO Submissions" recurs on the edit button, every visible and button
            ' column, and the Grid itself; renaming the group means changing each of these string
            ' literals.
            GridTab.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The Name "EditTaxReturn" differs from the property name, so code that looks this
            ' button up by name must use the Name string.
            EditTaxReturnButton = New Button() With {.Caption = "TDO Su&bmission", .Name = "EditTaxReturn"}
            EditTaxReturnButton.Height = 29
            EditTaxReturnButton.IsDataAction = False
            EditTaxReturnButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' This is the only filter marked IsRequired, which matches the trailing asterisk in
            ' its label caption; it is also the only filter given ReadOnly permission and paired
            ' with a >> button, so its value comes through that button rather than typing.
            TaxReturnIDFilterSelector = New NonMaskedTextBox() With {.Name = "TaxReturnIDFilterSelector"}
            TaxReturnIDFilterSelector.IsRequired = True
            TaxReturnIDFilterSelector.IsFilter = True
            TaxReturnIDFilterSelector.Height = 23
            TaxReturnIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            TaxReturnIDFilterSelector_Label = New Label()
            TaxReturnIDFilterSelector_Label.IsFilterLabel = True
            TaxReturnIDFilterSelector_Label.ForeColor = Color.White
            TaxReturnIDFilterSelector_Label.Caption = "TDO Submission: *"
            TaxReturnIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' Unlike the other buttons, this one gets no Name and no explicit Height, so both stay
            ' at whatever the Button type defaults to.
            TaxReturnIDFilterSelector_Button = New Button() With {.Caption = ">>"}

            ' The three combo box filters share one pattern: IsFilter, height 23, SystemDefault
            ' permission, and a white filter label beside each; no items are loaded here.
            ProcRootIDFilterComboBox = New ComboBox() With {.Name = "ProcRootIDFilterComboBox"}
            ProcRootIDFilterComboBox.IsFilter = True
            ProcRootIDFilterComboBox.Height = 23
            ProcRootIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            ProcRootIDFilterComboBox_Label = New Label()
            ProcRootIDFilterComboBox_Label.IsFilterLabel = True
            ProcRootIDFilterComboBox_Label.ForeColor = Color.White
            ProcRootIDFilterComboBox_Label.Caption = "Item Type:"
            ProcRootIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            ChangeLogTypeIDFilterComboBox = New ComboBox() With {.Name = "ChangeLogTypeIDFilterComboBox"}
            ChangeLogTypeIDFilterComboBox.IsFilter = True
            ChangeLogTypeIDFilterComboBox.Height = 23
            ChangeLogTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            ChangeLogTypeIDFilterComboBox_Label = New Label()
            ChangeLogTypeIDFilterComboBox_Label.IsFilterLabel = True
            ChangeLogTypeIDFilterComboBox_Label.ForeColor = Color.White
            ChangeLogTypeIDFilterComboBox_Label.Caption = "Change Type:"
            ChangeLogTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            AddedByUIDFilterComboBox = New ComboBox() With {.Name = "AddedByUIDFilterComboBox"}
            AddedByUIDFilterComboBox.IsFilter = True
            AddedByUIDFilterComboBox.Height = 23
            AddedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            AddedByUIDFilterComboBox_Label = New Label()
            AddedByUIDFilterComboBox_Label.IsFilterLabel = True
            AddedByUIDFilterComboBox_Label.ForeColor = Color.White
            AddedByUIDFilterComboBox_Label.Caption = "Changed By:"
            AddedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            ' CDate parses with the current culture, but since both day and month are 1 the bounds
            ' come out the same whether the culture reads day or month first.
            DateFromFilterDatePicker = New DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd MMM yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
            DateFromFilterDatePicker.IsFilter = True
            DateFromFilterDatePicker.Height = 23
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            DateFromFilterDatePicker_Label = New Label()
            DateFromFilterDatePicker_Label.IsFilterLabel = True
            DateFromFilterDatePicker_Label.ForeColor = Color.White
            DateFromFilterDatePicker_Label.Caption = "Date From:"
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            ' Uses the same format and bounds as the Date From picker; nothing in this constructor
            ' checks that Date From is not later than Date To.
            DateToFilterDatePicker = New DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd MMM yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
            DateToFilterDatePicker.IsFilter = True
            DateToFilterDatePicker.Height = 23
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            DateToFilterDatePicker_Label = New Label()
            DateToFilterDatePicker_Label.IsFilterLabel = True
            DateToFilterDatePicker_Label.ForeColor = Color.White
            DateToFilterDatePicker_Label.Caption = "Date To:"
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.SystemDefault

            ' The six COLUMN_ entries are named by literal strings rather than
            ' ChangeLog_List.Fields constants; all are text columns with Hidden permission and
            ' every optional argument left as Nothing.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextColumn, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'NOTE: Error button needs to be set to 21 because the internal button size adds 21 pixels
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The data columns below take their names from the ChangeLog_List.Fields constants, so
            ' the names track the data layer's field names. These ID columns use the HiddenColumn
            ' type as well as Hidden permission.
            Grid_Columns.AddedByUID = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.ADDEDBYUID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ChangeLogID = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.CHANGELOGID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ChangeLogTypeID = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.CHANGELOGTYPEID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FileRefID = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.FILEREFID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasFileRef is the only Boolean column, and ViewFileRefButton takes it as its last
            ' argument, so this assignment must stay before that one or the button column would
            ' receive Nothing.
            Grid_Columns.HasFileRef = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.HASFILEREF, ColumnType.BooleanColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ProcRootID and ChangeLogTypeID hold the IDs that the Item Type and Change Type combo
            ' filters match, while the visible name columns below show the matching text.
            Grid_Columns.ProcRootID = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.PROCROOTID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.TAXRETURNID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.TRAFFICLIGHTID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The visible columns are read-only text columns with header captions and a number in
            ' the eleventh argument (26, 7, 50, 75, 203), and each carries the "TDO Submissions"
            ' security group.
            Grid_Columns.AddedText = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.ADDEDTEXT, ColumnType.TextColumn, "Change By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 26, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The vbCrLf splits the header caption onto two lines, Change over Type.
            Grid_Columns.ChangeLogTypeName = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.CHANGELOGTYPENAME, ColumnType.TextColumn, "Change" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 7, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ItemTypeName = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.ITEMTYPENAME, ColumnType.TextColumn, "Item Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ItemName = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.ITEMNAME, ColumnType.TextColumn, "Item", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortChangeText = New GridColumn(TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.SHORTCHANGETEXT, ColumnType.TextColumn, "Details", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 203, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A literal-named button column, 75 wide and pinned right, whose last argument links
            ' it to the HasFileRef Boolean column built above.
            Grid_Columns.ViewFileRefButton = New GridColumn("GRID_VIEWFILEREFBUTTON", ColumnType.ButtonColumn, "View File", 75, PinnedColumnPosition.Right, PermissionType.SystemDefault, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasFileRef)
            ' Pinned right next to the View File column, 29 wide with a >> caption; it is the only
            ' column passing True as the seventh argument.
            Grid_Columns.EditChangeLogButton = New GridColumn("GRID_EDITCHANGELOGBUTTON", ColumnType.ButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.SystemDefault, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Grid gets the structure type, not column objects, so every Grid_Columns property
            ' must be assigned before this line; the CHANGELOGID constant passed here is the same
            ' one used for the hidden ChangeLogID column.
            Grid = New Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.ChangeLog_List.Fields.CHANGELOGID, PermissionType.SystemDefault, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, False)
            ' The strip holds only GridTab, and the "Grid" argument matches GridTab.Name.
            Tabs = New TabStrip({GridTab}.ToList(), "Grid")
            ' The last step and the only use of the stored configuration.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub
        ''' <summary>
        ''' Not part of IFields; the initializer runs before the constructor body, and being
        ''' nullable, callers can set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4176

        ''' <summary>
        ''' Only the three header labels are mapped to IFields members; the other controls are
        ''' reachable only through the Fields type itself.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Every control property below is assigned once in the constructor, but all have public
        ''' setters, so outside code can replace a control after construction.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property EditTaxReturnButton As Button
        Public Property TaxReturnIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' A plain value with no link to TaxReturnIDFilterSelector in this class; the constructor
        ''' never sets it, so it stays Nothing until a caller assigns it.
        ''' </summary>
        Public Property TaxReturnID As Integer?
        Public Property TaxReturnIDFilterSelector_Button As Button
        Public Property TaxReturnIDFilterSelector_Label As Label

        Public Property ProcRootIDFilterComboBox As ComboBox
        Public Property ProcRootIDFilterComboBox_Label As Label
        Public Property ChangeLogTypeIDFilterComboBox As ComboBox
        Public Property ChangeLogTypeIDFilterComboBox_Label As Label
        Public Property AddedByUIDFilterComboBox As ComboBox
        Public Property AddedByUIDFilterComboBox_Label As Label
        Public Property DateFromFilterDatePicker As DatePicker
        Public Property DateFromFilterDatePicker_Label As Label
        Public Property DateToFilterDatePicker As DatePicker
        Public Property DateToFilterDatePicker_Label As Label
        ''' <summary>
        ''' Built last in the constructor from the Grid_Columns type; replacing it afterwards does
        ''' not rebuild the column definitions.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' All members are Shared, so a Grid_Columns instance carries no data and the column set
        ''' exists once per application domain; each new Fields instance replaces these column
        ''' objects, and every instance sees the most recently built set.
        ''' </summary>
        Friend Structure Grid_Columns 'NOTE: When writing the column descriptions, you can assign keyboard shortcuts by using a single ampersand (&) before the character you want to use (Eg. &File...)
            ''' <summary>
            ''' The six COLUMN_ entries are hidden text columns created by literal name in the
            ''' constructor.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' These eight properties back the hidden ID and flag columns named from
            ''' ChangeLog_List.Fields.
            ''' </summary>
            Public Shared Property AddedByUID As GridColumn
            Public Shared Property ChangeLogID As GridColumn
            Public Shared Property ChangeLogTypeID As GridColumn
            Public Shared Property FileRefID As GridColumn
            Public Shared Property HasFileRef As GridColumn
            Public Shared Property ProcRootID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            ''' <summary>
            ''' These five properties back the visible read-only text columns, in the order they are
            ''' created in the constructor.
            ''' </summary>
            Public Shared Property AddedText As GridColumn
            Public Shared Property ChangeLogTypeName As GridColumn
            Public Shared Property ItemTypeName As GridColumn
            Public Shared Property ItemName As GridColumn
            Public Shared Property ShortChangeText As GridColumn

            ''' <summary>
            ''' The two button columns are pinned right; the View File button depends on HasFileRef
            ''' being assigned first.
            ''' </summary>
            Public Shared Property ViewFileRefButton As GridColumn
            Public Shared Property EditChangeLogButton As GridColumn
        End Structure
    End Class

End Namespace
