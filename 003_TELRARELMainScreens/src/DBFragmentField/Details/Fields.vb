' Builds, inside one constructor, every control of a four-tab screen: header labels, a collapsible
' filter panel with two filter combo boxes, four tabs, Save and Cancel button pairs for three of
' those tabs, and four grids. Each grid's columns are shared GridColumn properties on a nested
' structure. The constructor fills a structure first and only then creates that Grid, handing it
' the structure's Type and the field name of its hidden ID column. Column names come from
' field-name constants under the Silos alias, which ties each grid to the data layer's field
' names. The TabStrip is created last, from the four Tab objects already assigned.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Tabs
Imports Silos = TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace DBFragmentField.Details

    ''' <summary>
    ''' Exposes every control as a public, settable property, but within this class only the
    ''' constructor assigns them. Only the three header labels carry Implements clauses, so code
    ''' that holds just an IFields sees none of the filter, tab or grid controls.
    ''' </summary>
    Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

#Region "DISPLAY BAR"
        ''' <summary>
        ''' Configuration passed to the constructor. In this class it is read once, when the tab
        ''' strip's custom key handlers are attached at the very end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The only members bound to IFields; all other properties are reachable only through the
        ''' concrete Fields type.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Filter panel controls, all created in the constructor. Every button in this class is
        ''' given a height of 29. The Collapse and Expand buttons pair by name with the collapsed
        ''' and expanded Filters labels.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' Built with a bold 8-point font in a yellow given by explicit ARGB components rather than
        ''' a named colour, so it stands apart from the white filter-panel labels.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable Integer set by its property initializer, which runs before the constructor
        ''' body. Because the property is public and settable, outside code may replace the value or
        ''' set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5474
#End Region

#Region "TABS"
        ''' <summary>
        ''' Assigned last in the constructor, because its TabStrip is built from the four Tab
        ''' properties below and would otherwise receive Nothing entries.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property FragmentTab As Tab
        ''' <summary>
        ''' Each tab's Name differs from its Caption; the Name is what the TabStrip's second
        ''' argument refers to for FragmentTab.
        ''' </summary>
        Public Property DBFragmentFieldTab As Tab
        Public Property CCHTaxReturnWorksheetSectionTab As Tab
        Public Property CCHTaxReturnFieldTab As Tab
        ''' <summary>
        ''' One Save and one Cancel button per tab, named after the tab they belong to; no pair is
        ''' declared for FragmentTab.
        ''' </summary>
        Public Property DBFragmentFieldSaveButton As Button
        Public Property DBFragmentFieldCancelButton As Button
        Public Property CCHTaxReturnWorksheetSectionSaveButton As Button
        Public Property CCHTaxReturnWorksheetSectionCancelButton As Button
        Public Property CCHTaxReturnFieldSaveButton As Button
        Public Property CCHTaxReturnFieldCancelButton As Button
#End Region

#Region "FILTERS"
        ''' <summary>
        ''' Each filter combo box has a companion label property with a _Label suffix. The
        ''' constructor hides both halves of each pair at design level.
        ''' </summary>
        Public Property FragmentIDFilterComboBox As ComboBox
        Public Property FragmentIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Named for ScreenControlID, which also exists as a hidden Number column in
        ''' DBFragmentFieldGrid.
        ''' </summary>
        Public Property DBFragmentField_ScreenControlIDFilterComboBox As ComboBox
        Public Property DBFragmentField_ScreenControlIDFilterComboBox_Label As Label
#End Region

#Region "GRIDS"
        ''' <summary>
        ''' Grid of fragment rows keyed by Silos.Fragment.Fields.FRAGMENTID. It is the only one of
        ''' the four grids with neither sort-order buttons nor a delete button.
        ''' </summary>
        Public Property FragmentGrid As Grid

        ''' <summary>
        ''' Column set for FragmentGrid. The members are Shared, so there is one set per process
        ''' rather than per Fields instance, and constructing a second Fields replaces every column
        ''' object here. The structure is not instantiated in this class; it is passed by Type to
        ''' the Grid constructor.
        ''' </summary>
        Friend Structure FragmentGrid_Columns
            ''' <summary>
            ''' The six COLUMN_ bookkeeping columns open each of the four structures under identical
            ''' names. Each is built as an AlwaysHidden Text column, so keep the four copies in step
            ''' when adding or renaming one.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' FragmentID is the hidden key column; its field constant is also passed to the Grid
            ''' as the key. WorksheetName is the one visible data column.
            ''' </summary>
            Public Shared Property FragmentID As GridColumn
            Public Shared Property WorksheetName As GridColumn
            Public Shared Property EditFragmentButton As GridColumn
        End Structure
        ''' <summary>
        ''' Grid of fragment-field rows keyed by FRAGMENTFIELDID. Each row also carries a FragmentID
        ''' under the same field name that FragmentGrid uses as its key.
        ''' </summary>
        Public Property DBFragmentFieldGrid As Grid

        ''' <summary>
        ''' Column set for DBFragmentFieldGrid, Shared like the others. After the bookkeeping
        ''' columns come hidden ID, sort and text fields, visible captions split by two separator
        ''' columns, a checkbox, an edit button and the up/down sort buttons.
        ''' </summary>
        Friend Structure DBFragmentFieldGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' BusinessLogicText is built as an AlwaysHidden column; the visible text is
            ''' ShortBusinessLogicText further down.
            ''' </summary>
            Public Shared Property BusinessLogicText As GridColumn
            Public Shared Property FragmentFieldID As GridColumn
            Public Shared Property FragmentID As GridColumn
            ''' <summary>
            ''' ScreenControlID, SortOrder and TrafficLightID are all built as hidden Number
            ''' columns, like the key.
            ''' </summary>
            Public Shared Property ScreenControlID As GridColumn
            Public Shared Property SortOrder As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property WorkSheetName As GridColumn
            Public Shared Property FragmentFieldFullName As GridColumn
            ''' <summary>
            ''' In declaration order the two separator columns bracket ScreenCaption and
            ''' ControlCaption. Their column names are literal strings matching the property names
            ''' rather than Silos field constants.
            ''' </summary>
            Public Shared Property PostSeparator122083 As GridColumn
            Public Shared Property ScreenCaption As GridColumn
            Public Shared Property ControlCaption As GridColumn
            Public Shared Property PreSeparator122085 As GridColumn
            Public Shared Property ShortBusinessLogicText As GridColumn
            Public Shared Property IsComplete As GridColumn
            Public Shared Property EditDBFragmentFieldButton As GridColumn
            ''' <summary>
            ''' Sort-order button columns appear only here and in the worksheet-section structure,
            ''' the two grids that also hold a hidden SortOrder column.
            ''' </summary>
            Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn
            Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn
        End Structure
        ''' <summary>
        ''' Grid of worksheet-section rows keyed by TAXRETURNWORKSHEETSECTIONID. That key field is
        ''' one of the two lookup fields named by the field grid's Worksheet Section combo column.
        ''' </summary>
        Public Property CCHTaxReturnWorksheetSectionGrid As Grid

        ''' <summary>
        ''' Column set for the worksheet-section grid. It is the only structure holding both a
        ''' delete button and sort-order buttons.
        ''' </summary>
        Friend Structure CCHTaxReturnWorksheetSectionGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' SortOrder is declared first here but built as an AlwaysHidden Number column, paired
            ''' with the up/down button columns at the end of the structure.
            ''' </summary>
            Public Shared Property SortOrder As GridColumn
            Public Shared Property TaxReturnWorksheetSectionID As GridColumn
            ''' <summary>
            ''' FragmentID here becomes a visible combo column rather than a hidden number, unlike
            ''' in DBFragmentFieldGrid.
            ''' </summary>
            Public Shared Property FragmentID As GridColumn
            Public Shared Property WorksheetSectionName As GridColumn
            Public Shared Property WorksheetSubSectionName As GridColumn
            Public Shared Property GridName As GridColumn
            Public Shared Property DeleteButton As GridColumn
            Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn
            Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn
        End Structure


        ''' <summary>
        ''' Grid of field rows keyed by TAXRETURNFIELDID. Each row refers to both a worksheet and a
        ''' worksheet section through combo-box columns.
        ''' </summary>
        Public Property CCHTaxReturnFieldGrid As Grid

        ''' <summary>
        ''' Column set for the field grid: bookkeeping columns, a hidden key, two lookup combo
        ''' columns, one text field and a delete button, with no sort-order columns.
        ''' </summary>
        Friend Structure CCHTaxReturnFieldGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' TaxReturnFieldID is the only hidden data column in this structure; the other data
            ''' columns are built as Hidden-permission combos or text.
            ''' </summary>
            Public Shared Property TaxReturnFieldID As GridColumn
            Public Shared Property FragmentID As GridColumn
            Public Shared Property TaxReturnWorksheetSectionID As GridColumn
            Public Shared Property FieldName As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

#End Region

        ''' <summary>
        ''' Builds controls in a fixed order: display labels and filter buttons, then tabs with
        ''' their Save and Cancel buttons, then filter combo boxes, then for each grid its columns
        ''' followed by the grid, and finally the TabStrip. Two orderings matter. Each structure's
        ''' shared columns are assigned before its Grid is created from the structure's Type, and
        ''' all four tabs exist before the TabStrip list is built.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Stored before anything else. The field is ReadOnly, so this is the only place it can
            ' be set, and only the final UseCustomKeyHandlers call reads it.
            _cfg = configuration
            '----------------------------------
            'Display
            '----------------------------------
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "CCH Export / Import Info"
            }

            ' Created with a 12-point yellow font but no caption; nothing in this constructor
            ' fills it in.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is concatenated once, when the controls are built. A later change to the
            ' current user's display name or role is therefore not reflected in this label.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False, 'INSTEAD OF TRYING TO VERTICALLY CENTER, IT IS EASIER TO TAKE THE AUTO SIZE OFF AND SET THE HEIGHT
                .Font = StyleHelper.GetFont(8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The expanded and collapsed labels share caption, font and colour. Only
            ' TextOrientation differs, set to Vertical on the collapsed one.
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' Collapse and Expand carry the "<<" and ">>" captions and are paired by name with the
            ' two Filters labels above.
            FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' Captions here and on the Save and Cancel buttons put an ampersand before one letter,
            ' the Windows access-key convention: F for Filter, L for Clear, S and C for each Save
            ' and Cancel.
            FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Yellow is given as ARGB components; the other filter-panel labels use Color.White.
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }


            ' The two Filters labels and the validation label get a Hidden design permission. The
            ' filter-panel buttons and header labels are left at whatever default the controls
            ' carry.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            '----------------------------------
            'Tabs
            '----------------------------------

            FragmentTab = New Tab With {
                .Name = "Fragment",
                .Caption = "Worksheets"
            }
            ' All four tabs and the three Save buttons use the same security-group string; the
            ' Cancel buttons are given none.
            FragmentTab.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            DBFragmentFieldTab = New Tab With {
                .Name = "DBFragmentField",
                .Caption = "CCH Export Fields"
            }
            DBFragmentFieldTab.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            ' All three Cancel buttons share the Name "CancelButton", while the matching Save
            ' buttons are given no Name.
            DBFragmentFieldCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' IsDataAction is set on each Save button and on no Cancel button; DefaultTabStop is
            ' False on all six.
            DBFragmentFieldSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Same security-group string as the tabs and the grids.
            DBFragmentFieldSaveButton.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            CCHTaxReturnWorksheetSectionTab = New Tab With {
                .Name = "CCHTaxReturnWorksheetSection",
                .Caption = "CCH Import Worksheet Sections"
            }
            ' Same group as the other tabs, so all four tabs are governed by one security group.
            CCHTaxReturnWorksheetSectionTab.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            CCHTaxReturnWorksheetSectionCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            CCHTaxReturnWorksheetSectionSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Mirrors the DBFragmentField Save button exactly, apart from the property it is
            ' stored in.
            CCHTaxReturnWorksheetSectionSaveButton.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            CCHTaxReturnFieldTab = New Tab With {
                .Name = "CCHTaxReturnField",
                .Caption = "CCH Import Fields"
            }
            ' Last of the four tabs; its Name differs from its Caption like the others.
            CCHTaxReturnFieldTab.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            CCHTaxReturnFieldCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            CCHTaxReturnFieldSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Third and last Save button, again with the shared security-group string.
            CCHTaxReturnFieldSaveButton.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            '----------------------------------
            'Filters
            '----------------------------------

            FragmentIDFilterComboBox = New ComboBox With {
                .Name = "FragmentIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ' Both filter combo boxes are marked IsFilter, hidden at design level and given a Name
            ' equal to their property name.
            FragmentIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' Filter labels are marked IsFilterLabel and are hidden at design level just like
            ' their combo boxes.
            FragmentIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "CCH Worksheet:"
            }
            FragmentIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            ' Second filter combo box, built with the same height and flags as the first.
            DBFragmentField_ScreenControlIDFilterComboBox = New ComboBox With {
                .Name = "DBFragmentField_ScreenControlIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            DBFragmentField_ScreenControlIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            DBFragmentField_ScreenControlIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .Caption = "Screen Control:"
            }
            DBFragmentField_ScreenControlIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            '----------------------------------
            'Grids
            '----------------------------------
            FragmentGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            FragmentGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            FragmentGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            FragmentGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error-button column is the only bookkeeping column with a number (21) in the
            ' fourth slot, and it is pinned Left through Telerik's PinnedColumnPosition enum,
            ' imported under an alias.
            FragmentGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            FragmentGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden Number column carrying the key; its field constant is the same one passed to
            ' the Grid below as the key field name.
            FragmentGrid_Columns.FragmentID = New GridColumn(Silos.Fragment.Fields.FRAGMENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The grid's single visible data column: ViewOnly, captioned, and tied to the shared
            ' security-group string.
            FragmentGrid_Columns.WorksheetName = New GridColumn(Silos.Fragment.Fields.WORKSHEETNAME, ColumnType.Text, "Worksheet", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 255, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Button column pinned Right, and the only column in this grid with Hidden permission.
            ' Like DBFragmentFieldGrid's edit button, it has True in the first flag after the
            ' permission.
            FragmentGrid_Columns.EditFragmentButton = New GridColumn("FRAGMENTGRID_EDITFRAGMENTBUTTON", ColumnType.Button, "CCH Export Code >>", 134, PinnedColumnPosition.Right, PermissionType.Hidden, True, False, False, False, Nothing, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The third argument names the key field and matches the FragmentID column; the
            ' eleventh is the shared security-group string. Every boolean here is False, including
            ' the slots where the sort-enabled and delete-enabled grids pass True.
            FragmentGrid = New Grid("FragmentGrid",
                                    GetType(FragmentGrid_Columns),
                                    Silos.Fragment.Fields.FRAGMENTID,
                                    PermissionType.Hidden,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    "CCH Export Import Info",
                                    False,
                                    Nothing,
                                    Nothing,
                                    Nothing,
                                    False,
                                    False)

            ' Same six bookkeeping columns as FragmentGrid, built with identical arguments.
            DBFragmentFieldGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' BusinessLogicText stays AlwaysHidden; the ViewOnly ShortBusinessLogicText column
            ' further down is the one carrying a caption.
            DBFragmentFieldGrid_Columns.BusinessLogicText = New GridColumn(Silos.DBFragmentField.Fields.BUSINESSLOGICTEXT, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' FragmentFieldID is the column named as key in the Grid call below.
            DBFragmentFieldGrid_Columns.FragmentFieldID = New GridColumn(Silos.DBFragmentField.Fields.FRAGMENTFIELDID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.FragmentID = New GridColumn(Silos.DBFragmentField.Fields.FRAGMENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.ScreenControlID = New GridColumn(Silos.DBFragmentField.Fields.SCREENCONTROLID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The hidden SortOrder pairs with the two sort-order button columns built at the end
            ' of this block.
            DBFragmentFieldGrid_Columns.SortOrder = New GridColumn(Silos.DBFragmentField.Fields.SORTORDER, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.TrafficLightID = New GridColumn(Silos.DBFragmentField.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here the data columns are ViewOnly and carry captions. WorkSheetName and
            ' FragmentFieldFullName come first, followed by the separator.
            DBFragmentFieldGrid_Columns.WorkSheetName = New GridColumn(Silos.DBFragmentField.Fields.WORKSHEETNAME, ColumnType.Text, "CCH Worksheet", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 255, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.FragmentFieldFullName = New GridColumn(Silos.DBFragmentField.Fields.FRAGMENTFIELDFULLNAME, ColumnType.Text, "CCH Worksheet Field", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 229, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separator columns get literal names, a 5 in the fourth slot and no caption. This one
            ' follows FragmentFieldFullName, and PreSeparator122085 precedes
            ' ShortBusinessLogicText.
            DBFragmentFieldGrid_Columns.PostSeparator122083 = New GridColumn("PostSeparator122083", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.ScreenCaption = New GridColumn(Silos.DBFragmentField.Fields.SCREENCAPTION, ColumnType.Text, "Screen Caption", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.ControlCaption = New GridColumn(Silos.DBFragmentField.Fields.CONTROLCAPTION, ColumnType.Text, "Control Caption", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.PreSeparator122085 = New GridColumn("PreSeparator122085", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.ShortBusinessLogicText = New GridColumn(Silos.DBFragmentField.Fields.SHORTBUSINESSLOGICTEXT, ColumnType.Text, "Short Business Logic", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 103, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsComplete is a centred CheckBox column, and it is the one data column in this grid
            ' with Hidden rather than ViewOnly permission.
            DBFragmentFieldGrid_Columns.IsComplete = New GridColumn(Silos.DBFragmentField.Fields.ISCOMPLETE, ColumnType.CheckBox, "Complete?", 60, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Edit button pinned Right, with the same flag pattern as FragmentGrid's edit button.
            DBFragmentFieldGrid_Columns.EditDBFragmentFieldButton = New GridColumn("DBFRAGMENTFIELDGRID_EDITDBFRAGMENTFIELDBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Hidden, True, False, False, False, Nothing, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The up button's caption is built by converting character code 581 to a string, while
            ' the down button uses the literal "V". Both have 21 in the fourth slot, are pinned
            ' Right and have no security group.
            DBFragmentFieldGrid_Columns.COLUMN_SORTORDERUPBUTTON = New GridColumn("COLUMN_SORTORDERUPBUTTON", ColumnType.Button, CStr(Convert.ToChar(581)), 21, PinnedColumnPosition.Right, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DBFragmentFieldGrid_Columns.COLUMN_SORTORDERDOWNBUTTON = New GridColumn("COLUMN_SORTORDERDOWNBUTTON", ColumnType.Button, "V", 21, PinnedColumnPosition.Right, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Keyed by FRAGMENTFIELDID, with True in the fifth and seventh slots. The fifth-slot
            ' True is shared only with the worksheet-section grid, the other grid that has
            ' sort-order buttons.
            DBFragmentFieldGrid = New Grid("DBFragmentFieldGrid",
                                    GetType(DBFragmentFieldGrid_Columns),
                                    Silos.DBFragmentField.Fields.FRAGMENTFIELDID,
                                    PermissionType.Hidden,
                                    True,
                                    False,
                                    True,
                                    False,
                                    False,
                                    False,
                                    "CCH Export Import Info",
                                    False,
                                    Nothing,
                                    Nothing,
                                    Nothing,
                                    False,
                                    False)


            ' Same six bookkeeping columns as the other grids.
            CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden SortOrder Number column, paired with the up/down buttons at the end of this
            ' block, as in DBFragmentFieldGrid.
            CCHTaxReturnWorksheetSectionGrid_Columns.SortOrder = New GridColumn(Silos.CCHTaxReturnWorksheetSection.Fields.SORTORDER, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.TaxReturnWorksheetSectionID = New GridColumn(Silos.CCHTaxReturnWorksheetSection.Fields.TAXRETURNWORKSHEETSECTIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' FragmentID is a ComboBox column captioned Worksheet. The two field names after the
            ' alignment are FragmentGrid's key and WorksheetName fields. It has True in the third
            ' flag after the permission, as do both combo columns of the field grid.
            CCHTaxReturnWorksheetSectionGrid_Columns.FragmentID = New GridColumn(Silos.CCHTaxReturnWorksheetSection.Fields.FRAGMENTID, ColumnType.ComboBox, "Worksheet", Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, True, False, Nothing, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Fragment.Fields.FRAGMENTID, Silos.Fragment.Fields.WORKSHEETNAME, Nothing, Nothing, Nothing, Nothing)
            ' Has True in the fourth flag after the permission. The field grid's section combo and
            ' FieldName columns share that pattern; the sub-section and grid-name columns leave it
            ' False.
            CCHTaxReturnWorksheetSectionGrid_Columns.WorksheetSectionName = New GridColumn(Silos.CCHTaxReturnWorksheetSection.Fields.WORKSHEETSECTIONNAME, ColumnType.Text, "Worksheet Section", Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, True, 255, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.WorksheetSubSectionName = New GridColumn(Silos.CCHTaxReturnWorksheetSection.Fields.WORKSHEETSUBSECTIONNAME, ColumnType.Text, "Worksheet Sub-Section", Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, 255, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.GridName = New GridColumn(Silos.CCHTaxReturnWorksheetSection.Fields.GRIDNAME, ColumnType.Text, "Grid", Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, 255, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Delete button captioned "X" that uses the "System" security group instead of the
            ' shared string used elsewhere, with True in the second flag after the permission.
            CCHTaxReturnWorksheetSectionGrid_Columns.DeleteButton = New GridColumn("CCHTAXRETURNWORKSHEETSECTIONGRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Hidden, False, True, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Sort-order buttons built with the same arguments as in DBFragmentFieldGrid.
            CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_SORTORDERUPBUTTON = New GridColumn("COLUMN_SORTORDERUPBUTTON", ColumnType.Button, CStr(Convert.ToChar(581)), 21, PinnedColumnPosition.Right, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_SORTORDERDOWNBUTTON = New GridColumn("COLUMN_SORTORDERDOWNBUTTON", ColumnType.Button, "V", 21, PinnedColumnPosition.Right, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' True in the fifth slot, as for the other sort-enabled grid. True in the twelfth
            ' slot, which it shares only with the field grid, the other grid holding a delete
            ' button.
            CCHTaxReturnWorksheetSectionGrid = New Grid("CCHTaxReturnWorksheetSectionGrid",
                                    GetType(CCHTaxReturnWorksheetSectionGrid_Columns),
                                    Silos.CCHTaxReturnWorksheetSection.Fields.TAXRETURNWORKSHEETSECTIONID,
                                    PermissionType.Hidden,
                                    True,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    "CCH Export Import Info",
                                    True,
                                    Nothing,
                                    Nothing,
                                    Nothing,
                                    False,
                                    False)

            ' Same six bookkeeping columns again; this grid adds no sort-order columns.
            CCHTaxReturnFieldGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnFieldGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnFieldGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TaxReturnFieldID is the hidden key named in the Grid call below.
            CCHTaxReturnFieldGrid_Columns.TaxReturnFieldID = New GridColumn(Silos.CCHTaxReturnField.Fields.TAXRETURNFIELDID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Worksheet combo built exactly like the one in the worksheet-section grid, naming
            ' FragmentGrid's key and WorksheetName fields as its lookup pair.
            CCHTaxReturnFieldGrid_Columns.FragmentID = New GridColumn(Silos.CCHTaxReturnField.Fields.FRAGMENTID, ColumnType.ComboBox, "Worksheet", Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, True, False, Nothing, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Fragment.Fields.FRAGMENTID, Silos.Fragment.Fields.WORKSHEETNAME, Nothing, Nothing, Nothing, Nothing)
            ' Worksheet Section combo. Its lookup fields are the section grid's key and the
            ' section silo's WORKSHEETSECTIONFULLNAME, a field that is not among that grid's
            ' columns.
            CCHTaxReturnFieldGrid_Columns.TaxReturnWorksheetSectionID = New GridColumn(Silos.CCHTaxReturnField.Fields.TAXRETURNWORKSHEETSECTIONID, ColumnType.ComboBox, "Worksheet Section", Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, True, True, Nothing, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.CCHTaxReturnWorksheetSection.Fields.TAXRETURNWORKSHEETSECTIONID, Silos.CCHTaxReturnWorksheetSection.Fields.WORKSHEETSECTIONFULLNAME, Nothing, Nothing, Nothing, Nothing)
            ' FieldName is the only free-text data column in this grid.
            CCHTaxReturnFieldGrid_Columns.FieldName = New GridColumn(Silos.CCHTaxReturnField.Fields.FIELDNAME, ColumnType.Text, "Field", Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, True, 255, Nothing, Nothing, "CCH Export Import Info", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Delete button built like the worksheet-section grid's, with its own literal name and
            ' the "System" group.
            CCHTaxReturnFieldGrid_Columns.DeleteButton = New GridColumn("CCHTAXRETURNFIELDGRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Hidden, False, True, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Keyed by TAXRETURNFIELDID. Its only True flag is the twelfth slot, which it shares
            ' with the worksheet-section grid.
            CCHTaxReturnFieldGrid = New Grid("CCHTaxReturnFieldGrid",
                                    GetType(CCHTaxReturnFieldGrid_Columns),
                                    Silos.CCHTaxReturnField.Fields.TAXRETURNFIELDID,
                                    PermissionType.Hidden,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    "CCH Export Import Info",
                                    True,
                                    Nothing,
                                    Nothing,
                                    Nothing,
                                    False,
                                    False)

            '----------------------------------
            'Tabs
            '----------------------------------
            Tabs = New TabStrip(New List(Of Tab) From {
                                FragmentTab,
                                DBFragmentFieldTab,
                                CCHTaxReturnWorksheetSectionTab,
                                CCHTaxReturnFieldTab
                                }, "Fragment")
            ' The TabStrip above is built from the four Tab properties, so it must come after all
            ' of them are assigned. Its second argument matches FragmentTab's Name, so renaming
            ' that tab means changing this string too. Key handlers are attached last, once the
            ' strip exists, using the configuration stored at the start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub
    End Class
End Namespace
