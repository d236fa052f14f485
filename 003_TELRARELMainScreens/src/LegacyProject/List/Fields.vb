Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports DAL = TELRAREL.Common.DAL

Namespace LegacyProject.List
''' <summary>
''' Creates and configures every header, filter, tab and grid column control of the legacy project
''' list screen. This file does so only in the constructor.
''' </summary>
Public Class Fields : Implements IFields

#Region "INIT"

  ''' <summary>
  ''' Assigned once, in the constructor. The constructor writes _Cfg, which is this same field,
  ''' since Visual Basic identifiers are case-insensitive.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region

#Region "PROPERTIES"

#Region "HEADER PANEL"

  ''' <summary>
  ''' Only these three header labels are mapped to IFields members. Every other property in the
  ''' class is a plain public property with no Implements clause.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  ''' <summary>
  ''' The constructor gives this label a font and colour but no caption, so it starts out blank.
  ''' </summary>
  Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  ''' <summary>
  ''' The constructor sets AutoSize False and TopRight alignment on this label only. For example,
  ''' display name N and role R give the caption "N - R".
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#Region "FILTER PANEL"

  ''' <summary>
  ''' The four filter panel buttons and ExportReportButton are all 29 high.
  ''' ClientIDFilterSelector_Button gets no height at all.
  ''' </summary>
  Public Property FilterPanelClearButton As Button
  ''' <summary>
  ''' Like the other panel buttons, it gets no Name and no ControlPermissions setting in the
  ''' constructor.
  ''' </summary>
  Public Property FilterPanelFilterButton As Button
  ''' <summary>
  ''' The expanded and collapsed labels are both built up front with the same caption, font size 14
  ''' and white colour.
  ''' </summary>
  Public Property FilterPanelExpandedFilterLabel As Label
  ''' <summary>
  ''' This is the only control in the class with a TextOrientation set.
  ''' </summary>
  Public Property FilterPanelCollapsedFilterLabel As Label
  ''' <summary>
  ''' The "&lt;&lt;" caption appears only on this button. The "&gt;&gt;" used by its partner is
  ''' repeated on ClientIDFilterSelector_Button and as the header of EditLegacyProjectButton.
  ''' </summary>
  Public Property FilterPanelCollapseButton As Button
  ''' <summary>
  ''' This button has the same height as the collapse button and the same empty permission setup.
  ''' </summary>
  Public Property FilterPanelExpandButton As Button
  ''' <summary>
  ''' Its GetFont call is the only one here that passes a second argument (True). Its colour is an
  ''' RGB value rather than a named colour.
  ''' </summary>
  Public Property Filter_ValidationLabel As Label
  ''' <summary>
  ''' This is the only property with an initializer. Visual Basic runs that initializer before the
  ''' statements of Sub New, so it already holds 4739 inside the constructor. Being nullable, it can
  ''' later be set to Nothing.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4739

#End Region

#Region "CONTENT"

#Region "TABS"

  ''' <summary>
  ''' It is built near the end of the constructor, after the Grid, from a list that holds only
  ''' GridTab.
  ''' </summary>
  Public Property Tabs As TabStrip
  ''' <summary>
  ''' Its Name "Grid" is the string the TabStrip constructor later receives. Its caption repeats the
  ''' header title text.
  ''' </summary>
  Public Property GridTab As Tab

#End Region

  ''' <summary>
  ''' IsDataAction = False is set on this button only. It is also the only button given both a Name
  ''' and a security group.
  ''' </summary>
  Public Property ExportReportButton As Button

#Region "FILTERS"

  ''' <summary>
  ''' Every filter control follows one pattern: Name equal to the property name, IsFilter True,
  ''' Height 23 and PermissionType.None. Each is paired with a white label marked IsFilterLabel
  ''' whose caption ends in a colon.
  ''' </summary>
  Public Property FileHolderUIDFilterComboBox As ComboBox
  ''' <summary>
  ''' Filter labels get no Name, only a caption, colour and permission type.
  ''' </summary>
  Public Property FileHolderUIDFilterComboBox_Label As Label

  ''' <summary>
  ''' This is the only text box among the filters. Its Name still follows the property-name pattern
  ''' used by the combo boxes.
  ''' </summary>
  Public Property ClientIDFilterSelector As NonMaskedTextBox
  ''' <summary>
  ''' Starts as Nothing and is never assigned in this class. It is kept apart from the text held by
  ''' ClientIDFilterSelector.
  ''' </summary>
  Public Property ClientID As Integer?
  ''' <summary>
  ''' Its "&gt;&gt;" caption is the same text as FilterPanelExpandButton's, but it is sized and
  ''' named differently.
  ''' </summary>
  Public Property ClientIDFilterSelector_Button As Button
  ''' <summary>
  ''' This label takes PermissionType.Edit, matching the text box it sits beside.
  ''' </summary>
  Public Property ClientIDFilterSelector_Label As Label

  ''' <summary>
  ''' The matching grid data is split across two columns: FilterTaxYear is hidden and keyed, while
  ''' TaxYearText is the visible one headed "Tax Year".
  ''' </summary>
  Public Property FilterTaxYearFilterComboBox As ComboBox
  Public Property FilterTaxYearFilterComboBox_Label As Label

  ''' <summary>
  ''' Filter data lives in the hidden ProjectTypeID column, while the grid shows ProjectTypeCode
  ''' under the "Project Type" header.
  ''' </summary>
  Public Property ProjectTypeIDFilterComboBox As ComboBox
  Public Property ProjectTypeIDFilterComboBox_Label As Label

  ''' <summary>
  ''' Pairs with the hidden OfficeID column. The visible counterpart is OfficeName, headed "Office"
  ''' like this label.
  ''' </summary>
  Public Property OfficeIDFilterComboBox As ComboBox
  Public Property OfficeIDFilterComboBox_Label As Label

  ''' <summary>
  ''' The label reads "Tax Contact / Coordinator:" on one line, while the matching
  ''' TaxContactUserDisplayName column splits the same words over two lines.
  ''' </summary>
  Public Property TaxContactUIDFilterComboBox As ComboBox
  Public Property TaxContactUIDFilterComboBox_Label As Label

  ''' <summary>
  ''' The label says "Administrator:", while the visible AdminUserDisplayName column is headed just
  ''' "Admin".
  ''' </summary>
  Public Property AdminUIDFilterComboBox As ComboBox
  Public Property AdminUIDFilterComboBox_Label As Label

  ''' <summary>
  ''' Both this label and the visible ProjectComplexityName column use the word "Complexity".
  ''' </summary>
  Public Property ProjectComplexityIDFilterComboBox As ComboBox
  Public Property ProjectComplexityIDFilterComboBox_Label As Label

  ''' <summary>
  ''' The hidden column is LegacyProjectStatusID. The visible ProjectStatus column is headed "Legacy
  ''' Status At Migration" over two lines.
  ''' </summary>
  Public Property LegacyProjectStatusIDFilterComboBox As ComboBox
  Public Property LegacyProjectStatusIDFilterComboBox_Label As Label

  ''' <summary>
  ''' TeamMemberUID has a hidden column but, unlike the other ID filters, no display column of its
  ''' own.
  ''' </summary>
  Public Property TeamMemberUIDFilterComboBox As ComboBox
  Public Property TeamMemberUIDFilterComboBox_Label As Label

  ''' <summary>
  ''' This is the only check box among the filters. It pairs with the hidden IsConvertible column,
  ''' which is also a check box column.
  ''' </summary>
  Public Property IsConvertibleFilterCheckBox As CheckBox
  ''' <summary>
  ''' Its caption "Convertible?:" keeps the question mark before the colon.
  ''' </summary>
  Public Property IsConvertibleFilterCheckBox_Label As Label

#End Region

#Region "GRID"

  ''' <summary>
  ''' Columns are Shared properties, so there is one set per process. Every instance of Fields reads
  ''' and writes the same column objects, and each constructor call replaces them.
  ''' </summary>
  Friend Structure Grid_Columns

    ''' <summary>
    ''' The six COLUMN_ members use ColumnType.TextBoxColumn and are hidden only through
    ''' PermissionType.Hidden, unlike the data ID columns, which also use HiddenColumn.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    ''' <summary>
    ''' Like the other bookkeeping columns, it takes its name from a literal string equal to the
    ''' member name.
    ''' </summary>
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    ''' <summary>
    ''' This is the only bookkeeping column with a non-Nothing fourth argument and a pin position.
    ''' </summary>
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    ''' <summary>
    ''' Data columns start here. Each one is named from a DAL field constant, except the two edit
    ''' buttons, which use literal "GRID_" names. Declaration order matches the constructor's
    ''' assignment order.
    ''' </summary>
    Public Shared Property AdminUID As GridColumn
    Public Shared Property ClientID As GridColumn
    Public Shared Property FileHolderUID As GridColumn
    Public Shared Property FilterTaxYear As GridColumn
    ''' <summary>
    ''' EditProjectButton reads this column, so it has to be assigned before the button column is
    ''' built.
    ''' </summary>
    Public Shared Property HasProject As GridColumn
    Public Shared Property IsConvertible As GridColumn
    ''' <summary>
    ''' It is named from the same DAL constant the Grid uses as its key field.
    ''' </summary>
    Public Shared Property LegacyProjectID As GridColumn
    Public Shared Property LegacyProjectStatusID As GridColumn
    Public Shared Property OfficeID As GridColumn
    Public Shared Property ProjectComplexityID As GridColumn
    Public Shared Property ProjectID As GridColumn
    Public Shared Property ProjectTypeID As GridColumn
    Public Shared Property TaxContactUID As GridColumn
    Public Shared Property TeamMemberUID As GridColumn
    ''' <summary>
    ''' The seven user display-name columns all use 152 as their eleventh argument.
    ''' </summary>
    Public Shared Property FileHolderUserDisplayName As GridColumn
    Public Shared Property ClientName As GridColumn
    Public Shared Property ClientRef As GridColumn
    ''' <summary>
    ''' This is the visible tax year text. FilterTaxYear above holds the hidden value used by the
    ''' filter.
    ''' </summary>
    Public Shared Property TaxYearText As GridColumn
    Public Shared Property ProjectTypeCode As GridColumn
    Public Shared Property ProjectName As GridColumn
    Public Shared Property OfficeName As GridColumn
    Public Shared Property TaxContactUserDisplayName As GridColumn
    Public Shared Property AdminUserDisplayName As GridColumn
    Public Shared Property FrontloaderUserDisplayName As GridColumn
    Public Shared Property PreparerUserDisplayName As GridColumn
    Public Shared Property ReviewerUserDisplayName As GridColumn
    Public Shared Property SignerUserDisplayName As GridColumn
    Public Shared Property ProjectComplexityName As GridColumn
    ''' <summary>
    ''' It uses 50 as its eleventh argument, like ProjectName and ProjectStatus.
    ''' </summary>
    Public Shared Property EndPointText As GridColumn
    Public Shared Property ProjectStatus As GridColumn
    ''' <summary>
    ''' This is the only visible check box column and the only display column centred in its cell.
    ''' </summary>
    Public Shared Property IsNotComplete As GridColumn
    ''' <summary>
    ''' It is a button column with the "Projects" group string rather than "Legacy Projects", and it
    ''' takes HasProject as its last argument.
    ''' </summary>
    Public Shared Property EditProjectButton As GridColumn
    ''' <summary>
    ''' This is the narrower of the two right-pinned button columns (29 against 148).
    ''' </summary>
    Public Shared Property EditLegacyProjectButton As GridColumn

  End Structure

  ''' <summary>
  ''' It is assigned once per constructor call, after every Grid_Columns member has been written.
  ''' </summary>
  Public Property Grid As Grid

#End Region

#End Region

#End Region

#Region "CONSTRUCTOR"

  ''' <summary>
  ''' Order matters in three places. The configuration is stored first because it is passed to
  ''' UseCustomKeyHandlers at the end. HasProject is built before EditProjectButton, which takes it
  ''' as an argument. The Grid is built after all columns.
  ''' </summary>
  Public Sub New(configuration As Configuration)
'
' Header Panel
'
    _Cfg = configuration
    ' Font size 14 matches the filter panel labels. The header labels get no ControlPermissions
    ' setting in the constructor.
    HeaderPanelTitleLabel = New Label() With {
        .Font = StyleHelper.GetFont(14),
        .ForeColor = Color.White,
        .Caption = "Legacy Projects"
      }
    ' It is set one size smaller than the title and coloured with the named Color.Yellow.
    HeaderPanelSubTitleLabel = New Label() With {
        .Font = StyleHelper.GetFont(12),
        .ForeColor = Color.Yellow
      }
    ' Built from WFSV.CurrentUser once, at construction. The caption does not follow a later
    ' change of user within this instance.
    HeaderPanelUserInfoLabel = New Label() With {
        .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = StyleHelper.GetFont(8.25),
        .ForeColor = Color.White,
        .TextAlignment = Drawing.ContentAlignment.TopRight
      }
'
' Filter Panel
'
    FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
    ' Vertical orientation is the only difference from the expanded label.
    FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
    ' None of the four filter panel buttons gets a Name or a permission type, unlike the filter
    ' controls below.
    FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
    ' This button is paired with the collapse button above and has the same height.
    FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
    ' The ampersands place F, L and X as the access letters of the screen's buttons. Keep them
    ' distinct when adding captions.
    FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
    ' Its ampersand comes before l, not C, so the access letter is L.
    FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
    ' Starts with an empty caption. Its colour is given as RGB 255, 247, 91, not the named
    ' Color.Yellow used by the subtitle, so the two are different shades.
    Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

    ' Static labels get PermissionType.None, matching the filter controls below.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
    ' This uses the same None setting as the expanded label.
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
    ' Its caption starts empty, but the label still gets the same permission type as the static
    ' labels.
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

'
' Tabs
'
    GridTab = New Tab() With {.Name = "Grid", .Caption = "Legacy Projects"}
    ' The "Legacy Projects" group text is repeated as a plain string on ExportReportButton, every
    ' display column, EditLegacyProjectButton and the Grid. A rename has to touch all of them.
    GridTab.ControlPermissions.SecurityGroup = "Legacy Projects"

    ' Its Name "ExportReport" drops the word Button, unlike the filter controls, whose Name equals
    ' their property name.
    ExportReportButton = New Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
    ' The security group is set on the button itself. It has no DesignPermissionType setting.
    ExportReportButton.ControlPermissions.SecurityGroup = "Legacy Projects"

    ' This is the first of ten controls that share the same filter pattern, with only Name and
    ' control type changing.
    FileHolderUIDFilterComboBox = New ComboBox() With {.Name = "FileHolderUIDFilterComboBox", .IsFilter = True, .Height = 23}
    FileHolderUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    ' The label is created right after its control and gets the same permission type.
    FileHolderUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "File Holder:"}
    FileHolderUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' Height 23 and IsFilter match the combo boxes, so it lines up with them.
    ClientIDFilterSelector = New NonMaskedTextBox() With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
    ' Unlike every other filter, the client text box and its label use PermissionType.Edit rather
    ' than None.
    ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Edit
    ' Its caption "Client:" is shorter than the grid's "Client" and "Client ID" headers and names
    ' neither of them.
    ClientIDFilterSelector_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}
    ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
    ' Has no Name and no permission setting, unlike the text box and label beside it.
    ClientIDFilterSelector_Button = New Button() With {.Caption = ">>"}

    ' The Name repeats the "Filter" prefix of the property name exactly.
    FilterTaxYearFilterComboBox = New ComboBox() With {.Name = "FilterTaxYearFilterComboBox", .IsFilter = True, .Height = 23}
    FilterTaxYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    ' The label caption "Tax Year:" matches the header of the visible TaxYearText column.
    FilterTaxYearFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tax Year:"}
    FilterTaxYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' This follows the same pattern as the combo boxes above.
    ProjectTypeIDFilterComboBox = New ComboBox() With {.Name = "ProjectTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
    ProjectTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    ProjectTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Type:"}
    ProjectTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The Name equals the property name, as for every other filter.
    OfficeIDFilterComboBox = New ComboBox() With {.Name = "OfficeIDFilterComboBox", .IsFilter = True, .Height = 23}
    OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    OfficeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Office:"}
    OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' Same pattern as the other filters; only the Name and the label caption differ.
    TaxContactUIDFilterComboBox = New ComboBox() With {.Name = "TaxContactUIDFilterComboBox", .IsFilter = True, .Height = 23}
    TaxContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    TaxContactUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tax Contact / Coordinator:"}
    TaxContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The label caption below is longer than the grid header "Admin" for the same data.
    AdminUIDFilterComboBox = New ComboBox() With {.Name = "AdminUIDFilterComboBox", .IsFilter = True, .Height = 23}
    AdminUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    AdminUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Administrator:"}
    AdminUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The Name, IsFilter, Height and permission setting are identical in form to the other combo
    ' boxes.
    ProjectComplexityIDFilterComboBox = New ComboBox() With {.Name = "ProjectComplexityIDFilterComboBox", .IsFilter = True, .Height = 23}
    ProjectComplexityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    ProjectComplexityIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Complexity:"}
    ProjectComplexityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' This follows the same pattern as the other combo boxes.
    LegacyProjectStatusIDFilterComboBox = New ComboBox() With {.Name = "LegacyProjectStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
    LegacyProjectStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    LegacyProjectStatusIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Status at Migration:"}
    LegacyProjectStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' This filter has no visible grid column to match; only the hidden TeamMemberUID column does.
    TeamMemberUIDFilterComboBox = New ComboBox() With {.Name = "TeamMemberUIDFilterComboBox", .IsFilter = True, .Height = 23}
    TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    TeamMemberUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "User in Any Role:"}
    TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The check box takes the same Name, IsFilter, Height and permission settings as the combo
    ' boxes.
    IsConvertibleFilterCheckBox = New CheckBox() With {.Name = "IsConvertibleFilterCheckBox", .IsFilter = True, .Height = 23}
    IsConvertibleFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
    ' Its caption keeps the question mark from the grid data's yes/no nature and adds the usual
    ' trailing colon.
    IsConvertibleFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Convertible?:"}
    IsConvertibleFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' These bookkeeping columns use literal names instead of DAL constants and are all hidden.
    ' Only COLUMN_ERRORBUTTON sets the fourth argument (21) and a left pin.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Same argument list as COLUMN_ISVALID; only the name differs.
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Same argument list as the bookkeeping columns around it.
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Same argument list as the other bookkeeping columns, hidden and unpinned.
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This is the only left-pinned column in the whole grid. Both edit buttons pin right.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxColumn, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This is the last bookkeeping column. The DAL-named data columns follow.
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

'
' Table
'
    Grid_Columns.AdminUID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.ADMINUID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This and the neighbouring ID columns take their names from DAL field constants, so a renamed
    ' data field renames the column here too. All are hidden, both by column type and by
    ' PermissionType.Hidden.
    Grid_Columns.ClientID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.CLIENTID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This hidden column carries the value behind the File Holder filter and the
    ' FileHolderUserDisplayName column.
    Grid_Columns.FileHolderUID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.FILEHOLDERUID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' It is hidden, while TaxYearText shows the tax year.
    Grid_Columns.FilterTaxYear = New GridColumn(DAL.Silos.LegacyProject_List.Fields.FILTERTAXYEAR, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' HasProject and IsConvertible are check-box columns even though they are hidden. HasProject
    ' is reused below as the last argument of EditProjectButton.
    Grid_Columns.HasProject = New GridColumn(DAL.Silos.LegacyProject_List.Fields.HASPROJECT, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This hidden check box column matches IsConvertibleFilterCheckBox. It has no visible
    ' counterpart.
    Grid_Columns.IsConvertible = New GridColumn(DAL.Silos.LegacyProject_List.Fields.ISCONVERTIBLE, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The Grid's key argument uses this same DAL constant.
    Grid_Columns.LegacyProjectID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.LEGACYPROJECTID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This hidden column backs the "Status at Migration" filter.
    Grid_Columns.LegacyProjectStatusID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.LEGACYPROJECTSTATUSID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden, with the same argument list as the ID columns around it.
    Grid_Columns.OfficeID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.OFFICEID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This hidden column pairs with the visible ProjectComplexityName column.
    Grid_Columns.ProjectComplexityID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTCOMPLEXITYID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden. It sits beside HasProject, which EditProjectButton reads.
    Grid_Columns.ProjectID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden. ProjectTypeCode is the visible column for the same filter.
    Grid_Columns.ProjectTypeID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTTYPEID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden. TaxContactUserDisplayName shows the matching name.
    Grid_Columns.TaxContactUID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.TAXCONTACTUID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This is the last hidden ID column. Display columns follow.
    Grid_Columns.TeamMemberUID = New GridColumn(DAL.Silos.LegacyProject_List.Fields.TEAMMEMBERUID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

'
' Display
'
    Grid_Columns.FileHolderUserDisplayName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.FILEHOLDERUSERDISPLAYNAME, ColumnType.TextBoxColumn, "File Holder", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Its eleventh argument is 127, between the user-name columns' 152 and the short codes below.
    Grid_Columns.ClientName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.CLIENTNAME, ColumnType.TextBoxColumn, "Client", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 127, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The eleventh argument differs per display column: 152 for every user name, 127 for the
    ' client name, 16 here, and 11 for tax year. IsNotComplete instead sets the fourth argument to
    ' 60 and leaves the eleventh Nothing.
    Grid_Columns.ClientRef = New GridColumn(DAL.Silos.LegacyProject_List.Fields.CLIENTREF, ColumnType.TextBoxColumn, "Client ID", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 16, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' 11 is the smallest eleventh argument among the display columns.
    Grid_Columns.TaxYearText = New GridColumn(DAL.Silos.LegacyProject_List.Fields.TAXYEARTEXT, ColumnType.TextBoxColumn, "Tax Year", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 11, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' It shares 25 with OfficeName.
    Grid_Columns.ProjectTypeCode = New GridColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTTYPECODE, ColumnType.TextBoxColumn, "Project Type", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 25, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' It shares 50 with EndPointText and ProjectStatus.
    Grid_Columns.ProjectName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTNAME, ColumnType.TextBoxColumn, "Project Name", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.OfficeName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.OFFICENAME, ColumnType.TextBoxColumn, "Office", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 25, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' vbCrLf splits the header over two lines. ProjectStatus and IsNotComplete do the same.
    Grid_Columns.TaxContactUserDisplayName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.TAXCONTACTUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Tax Contact" & vbCrLf & "/ Coordinator", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This is one of the seven user display-name columns with 152.
    Grid_Columns.AdminUserDisplayName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.ADMINUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Admin", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' It uses the same arguments as the other role name columns; only the field and header differ.
    Grid_Columns.FrontloaderUserDisplayName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.FRONTLOADERUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Frontloader", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Same pattern as the neighbouring role columns.
    Grid_Columns.PreparerUserDisplayName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.PREPARERUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Preparer", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Same pattern as the neighbouring role columns.
    Grid_Columns.ReviewerUserDisplayName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.REVIEWERUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Reviewer", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This is the last of the seven 152 user-name columns.
    Grid_Columns.SignerUserDisplayName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.SIGNERUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Signer", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' 15 sits just below the client ID's 16.
    Grid_Columns.ProjectComplexityName = New GridColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTCOMPLEXITYNAME, ColumnType.TextBoxColumn, "Complexity", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 15, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' It uses the same eleventh argument as ProjectName.
    Grid_Columns.EndPointText = New GridColumn(DAL.Silos.LegacyProject_List.Fields.ENDPOINTTEXT, ColumnType.TextBoxColumn, "End Point", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The two-line header reads "Legacy Status" over "At Migration", and the column is backed by
    ' the hidden LegacyProjectStatusID.
    Grid_Columns.ProjectStatus = New GridColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTSTATUS, ColumnType.TextBoxColumn, "Legacy Status" & vbCrLf & "At Migration", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The only display column using MiddleCenter; all others use MiddleLeft.
    Grid_Columns.IsNotComplete = New GridColumn(DAL.Silos.LegacyProject_List.Fields.ISNOTCOMPLETE, ColumnType.CheckBoxColumn, "Not" & vbCrLf & "Complete?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' HasProject is passed as the last argument, so it must already be assigned above. Moving this
    ' line before it would pass Nothing. This column carries the "Projects" group string where
    ' every other visible column and the Grid carry "Legacy Projects".
    Grid_Columns.EditProjectButton = New GridColumn("GRID_EDITPROJECTBUTTON", ColumnType.ButtonColumn, "Converted Project >>", 148, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasProject)
    ' The only column whose seventh argument is True. Both edit buttons are pinned right, so they
    ' stay beside each other at the right edge.
    Grid_Columns.EditLegacyProjectButton = New GridColumn("GRID_EDITLEGACYPROJECTBUTTON", ColumnType.ButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Built only after every Grid_Columns member is assigned, because it receives the structure's
    ' type, not the column objects. LEGACYPROJECTID is the key field. The hidden LegacyProjectID
    ' column is named from the same DAL constant.
    Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.LegacyProject_List.Fields.LEGACYPROJECTID, PermissionType.None, False, False, False, False, False, False, "Legacy Projects", False, Nothing, Nothing, Nothing, False, False)
    ' "Grid" has to match GridTab.Name, the only tab in the strip.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
    ' _cfg must be assigned before this line. As a ReadOnly field assigned later, it would still
    ' be Nothing here.
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub

#End Region

End Class
End Namespace
