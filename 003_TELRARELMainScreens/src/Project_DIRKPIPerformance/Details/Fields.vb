Imports RalnoRo.WinForms

Namespace Project_DIRKPIPerformance.Details
    ''' <summary>
    ''' Builds every control of the DIR Performance screen once, in the constructor, and exposes
    ''' each one through IFields. The two nested structures hold the grid column definitions as
    ''' Shared properties, so they belong to the type and not to any one Fields instance.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields
        ''' <summary>
        ''' This field is kept only for the tab strip's custom key handlers at the end of the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' The order of steps matters here. The configuration is stored first because the last step
        ''' uses it. Columns are set before the grids that read their structures, and tabs are
        ''' created before the TabStrip that lists them.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' AppScreenID is the first value set. It is an Integer?, so the setter below accepts
            ' Nothing, but this constructor always gives it 4777. Nothing else in this class reads
            ' the number, so any meaning it has comes from the code that consumes IFields.
            Me._AppScreenID = 4777
            ' _cfg is ReadOnly, so this is the only place it can be assigned, and no property
            ' exposes or replaces it. A Fields instance therefore keeps the configuration it was
            ' built with. The argument is not checked for Nothing here; whatever is passed is
            ' stored and later handed to UseCustomKeyHandlers as it is.
            Me._cfg = configuration

            ' The title, the expanded filter label and the collapsed filter label all use
            ' GetFont(14, False, False) with white text. Changing the header size or colour
            ' therefore means editing each of those initializers, because no shared style value
            ' links them.
            Me._HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "DIR Performance"
            }

            ' The subtitle gets a font and a colour but no Caption in this constructor. It starts
            ' with whatever text the Label class gives by default, and stays that way until some
            ' code assigns a caption through HeaderPanelSubTitleLabel or the label object itself.
            Me._HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is built once, from the current user at construction time, so it does
            ' not follow a later change of user. With AutoSize off, the label's size comes from
            ' the layout, and TopRight alignment keeps the text against its right edge.
            Me._HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The expanded and collapsed labels carry the same "Filters" caption as two separate
            ' literals. New wording has to go into both, or the two states of the panel will show
            ' different text.
            Me._FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            ' Only this label sets TextOrientation, to Vertical. The expanded label keeps the
            ' Label default, so the two labels differ in orientation and in nothing else.
            Me._FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' The collapse and expand captions have no ampersand, so neither button gets an Alt
            ' access key. Every button built in this constructor, these two, Filter, Clear and
            ' both exports, is 29 high, while every filter input below is 23.
            Me._FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            ' This button differs from the collapse button only in its caption. Because ">>" also
            ' ends the headers of the two grid button columns, code should reach this control
            ' through FilterPanelExpandButton rather than by matching its text.
            Me._FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' The ampersands give the access keys: F here, L for Clear, and D and E for the two
            ' export buttons. A new caption on this screen should avoid those letters so the Alt
            ' shortcuts stay distinct.
            Me._FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            ' Unlike the two export buttons, neither the Filter button nor the Clear button is
            ' given a Name. Code that finds controls by Name will only find the exports among the
            ' buttons.
            Me._FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' The caption starts as an empty string, so the label shows no text until a message is
            ' written to it. This is the only GetFont call in the file whose second argument is
            ' True. The three-argument FromArgb builds an opaque colour from red, green and blue
            ' components.
            Me._Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' A VB object initializer can only assign direct members, so a nested setting such as
            ' ControlPermissions.DesignPermissionType cannot sit inside the With block. It is set
            ' on its own line once the object exists. Of the header and panel controls, only these
            ' three labels get a DesignPermissionType.
            Me._FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me._FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' These three lines have to stay after the label constructions above. Read any
            ' earlier, the fields would still be Nothing, and reading ControlPermissions from them
            ' would throw a NullReferenceException.
            Me._Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

            ' The tab's Name is the summary grid's name without its Grid suffix. The summary
            ' export button's Name is Export followed by the same stem. The breakdown tab, grid
            ' and export button follow the same pattern with the stem Project_DIRKPIPerformance,
            ' so a rename of one stem touches three places.
            Me._Project_DIRKPIPerformanceSummaryTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {
                                .Name = "Project_DIRKPIPerformanceSummary",
                                .Caption = "DIR Performance Summary"
                            }
            ' Both tabs, both export buttons, both grids and every visible data column carry this
            ' same security group string. Renaming the group means changing it in each of those
            ' places.
            Me._Project_DIRKPIPerformanceSummaryTab.ControlPermissions.SecurityGroup = "Days In Role Performance"

            ' The caption uses the word Breakdown, as do the summary grid's button header and the
            ' breakdown export caption. The Name keeps the shorter stem Project_DIRKPIPerformance
            ' with no Breakdown in it.
            Me._Project_DIRKPIPerformanceTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {
                                .Name = "Project_DIRKPIPerformance",
                                .Caption = "DIR Performance Breakdown"
                            }
            ' As with the labels, SecurityGroup is a member of ControlPermissions and cannot go in
            ' the initializer. It is set right after the tab is created and before the TabStrip at
            ' the end of the constructor receives the tab.
            Me._Project_DIRKPIPerformanceTab.ControlPermissions.SecurityGroup = "Days In Role Performance"

            ' IsDataAction is set only on the two export buttons, and both are False. The Filter,
            ' Clear, Collapse and Expand buttons leave it at the Button class default.
            Me._ExportProject_DIRKPIPerformanceSummaryButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                .Caption = "Export &DIR Performance Summary to Excel",
                                .Name = "ExportProject_DIRKPIPerformanceSummary",
                                .Height = 29,
                                .IsDataAction = False
                            }
            Me._ExportProject_DIRKPIPerformanceSummaryButton.ControlPermissions.SecurityGroup = "Days In Role Performance"

            ' Both export captions begin with Export, so only one of them can put its access key
            ' on the first letter. This button takes E, and the summary button marks the D of DIR
            ' instead.
            Me._ExportProject_DIRKPIPerformanceButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                .Caption = "&Export DIR Performance Breakdown to Excel",
                                .Name = "ExportProject_DIRKPIPerformance",
                                .Height = 29,
                                .IsDataAction = False
                            }
            ' The export buttons and tabs get a SecurityGroup but no DesignPermissionType. The
            ' filter controls below get the reverse: a DesignPermissionType and no SecurityGroup.
            Me._ExportProject_DIRKPIPerformanceButton.ControlPermissions.SecurityGroup = "Days In Role Performance"

            ' IsRequired matches the "*" at the end of the label caption. CDate parses with the
            ' current culture, but "01/01/1900" and "01/01/2050" read the same whether the day or
            ' the month comes first, so the limits do not shift between locales. The "dd MMM yyyy"
            ' format shows a two-digit day, an abbreviated month name and a four-digit year.
            Me._DateFromFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {
                                .Name = "DateFromFilterDatePicker",
                                .FormatString = "dd MMM yyyy",
                                .IsRequired = True,
                                .MinValue = CDate("01/01/1900"),
                                .MaxValue = CDate("01/01/2050"),
                                .IsFilter = True,
                                .Height = 23
                            }
            ' From here on, each filter control and its label receive FullAccess as
            ' DesignPermissionType straight after construction. That holds for all seven filter
            ' pairs: two date pickers, four combo boxes and one check box.
            Me._DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' Nothing in this constructor ties a label to its control by reference. The pairing
            ' rests only on the _Label suffix of the field and property names, so renaming a
            ' control's property means renaming its label's property to match.
            Me._DateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                .IsFilterLabel = True,
                                .ForeColor = Color.White,
                                .Caption = "Project Completed Date From: *"
                            }
            Me._DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' This picker uses the same limits and format as the From picker. Both have to change
            ' together so the two ends of the range accept the same dates.
            Me._DateToFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {
                                .Name = "DateToFilterDatePicker",
                                .FormatString = "dd MMM yyyy",
                                .IsRequired = True,
                                .MinValue = CDate("01/01/1900"),
                                .MaxValue = CDate("01/01/2050"),
                                .IsFilter = True,
                                .Height = 23
                            }
            Me._DateToFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' The From and To captions both end in an asterisk, matching IsRequired on both
            ' pickers. The combo boxes and the check box set no IsRequired, and their labels carry
            ' no asterisk.
            Me._DateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                .IsFilterLabel = True,
                                .ForeColor = Color.White,
                                .Caption = "Project Completed Date To: *"
                            }
            ' The two pickers share limits and format, but neither refers to the other. Nothing in
            ' this file compares their values, so the order of From and To is not checked here.
            Me._DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' The lookup combo boxes get only a Name, IsFilter and a height. No items, data source
            ' or selected value are set in this file, so each starts empty. Each Name repeats its
            ' property name without the leading underscore.
            Me._TeamRoleIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                                .Name = "TeamRoleIDFilterComboBox",
                                .IsFilter = True,
                                .Height = 23
                            }
            Me._TeamRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' Every filter label sets IsFilterLabel. The caption ends in a colon and carries no
            ' asterisk because this combo box is not marked as required.
            Me._TeamRoleIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                .IsFilterLabel = True,
                                .ForeColor = Color.White,
                                .Caption = "Team Role:"
                            }
            Me._TeamRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' The office filter is built the same way as the team role filter above, with the same
            ' height and the same IsFilter flag. A new lookup filter can follow this block as its
            ' template, including the two permission lines.
            Me._OfficeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                                .Name = "OfficeIDFilterComboBox",
                                .IsFilter = True,
                                .Height = 23
                            }
            Me._OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me._OfficeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                .IsFilterLabel = True,
                                .ForeColor = Color.White,
                                .Caption = "Office:"
                            }
            Me._OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' The workflow type filter is the last of the plain lookup combo boxes. Its name stem
            ' matches the hidden WorkflowTypeID columns defined further down for both grids.
            Me._WorkflowTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                                .Name = "WorkflowTypeIDFilterComboBox",
                                .IsFilter = True,
                                .Height = 23
                            }
            Me._WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' The caption's two words match the breakdown grid's "Workflow" and "Type" header,
            ' though there the text is split over two lines by vbCrLf.
            Me._WorkflowTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                .IsFilterLabel = True,
                                .ForeColor = Color.White,
                                .Caption = "Workflow Type:"
                            }
            Me._WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' The caption speaks of excluding child projects. The control's name pairs it with the
            ' hidden HasNoParentProject column in both grids, not with the visible
            ' HasParentProject column.
            Me._HasNoParentProjectFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
                                .Name = "HasNoParentProjectFilterCheckBox",
                                .IsFilter = True,
                                .Height = 23
                            }
            Me._HasNoParentProjectFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' The caption ends in both a question mark and a colon. This is a different literal
            ' from the breakdown grid's "Child Project?" header, so rewording one does not change
            ' the other.
            Me._HasNoParentProjectFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                .IsFilterLabel = True,
                                .ForeColor = Color.White,
                                .Caption = "Exclude Child Projects?:"
                            }
            Me._HasNoParentProjectFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' Only this filter's Name and property carry the Project_DIRKPIPerformance_ prefix.
            ' The other combo box names start directly with their field stem, so code that builds
            ' control names from field names needs this prefix as a special case.
            Me._Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                                .Name = "Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox",
                                .IsFilter = True,
                                .Height = 23
                            }
            Me._Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            ' The caption matches the security group string used throughout the screen, but the
            ' two are separate literals. Changing one does not change the other.
            Me._Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                .IsFilterLabel = True,
                                .Caption = "Days In Role Performance:"
                            }
            Me._Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

            ' These Shared properties must be assigned before the Grid constructor at the end of
            ' this block. That constructor receives only GetType of the structure, so it has no
            ' other route to the column objects. Because they are Shared, building a second Fields
            ' replaces the objects that any later reader of
            ' Project_DIRKPIPerformanceSummaryGrid_Columns sees.
            Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six COLUMN_ entries are named by literal strings rather than by list field
            ' constants. The same six strings are repeated for the breakdown grid, so a change to
            ' one name has to be made in both places.
            Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Like the other COLUMN_ entries apart from the error button, this one has no header,
            ' width, pin or security group, and is NoAccess.
            Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Of the six COLUMN_ entries, only the error button column is given a width, 21, and
            ' pinned to the left. The same holds in the breakdown grid.
            Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORTEXT is the last of the six literal-named entries. Every column after it
            ' takes its name from Project_DIRKPIPerformanceSummaryList.Fields, except the button
            ' column, which uses a literal.
            Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID and flag columns are NoAccess and have no header. Each shares its name stem
            ' with a filter control on this screen: office, team role, workflow type, status and
            ' child projects.
            Project_DIRKPIPerformanceSummaryGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.HASNOPARENTPROJECT, Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the text columns, the ID columns are Decimal.
            Project_DIRKPIPerformanceSummaryGrid_Columns.OfficeID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.OFFICEID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The name comes from a field constant of the summary list, so a rename made in that
            ' list reaches this column without an edit here. The column is NoAccess with no
            ' header, like the other hidden ID columns.
            Project_DIRKPIPerformanceSummaryGrid_Columns.RoleKPIReportStatusID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.ROLEKPIREPORTSTATUSID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The hidden columns are assigned in alphabetical order: HasNoParentProject, OfficeID,
            ' RoleKPIReportStatusID, TeamRoleID, WorkflowTypeID. The breakdown grid keeps the same
            ' order, with ProjectID slotted in after OfficeID.
            Project_DIRKPIPerformanceSummaryGrid_Columns.TeamRoleID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.TEAMROLEID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' WorkflowTypeID is the last hidden column of this grid. Everything assigned after it
            ' has a header, ReadOnly or FullAccess permission and the Days In Role Performance
            ' group.
            Project_DIRKPIPerformanceSummaryGrid_Columns.WorkflowTypeID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.WORKFLOWTYPEID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The eleventh argument here is 25, and the fourth is Nothing. Every visible text
            ' column in both grids follows that shape, with a number in the eleventh position and
            ' none in the fourth. The numeric, date, check box, separator and button columns
            ' instead give the fourth position a value and leave the eleventh Nothing.
            Project_DIRKPIPerformanceSummaryGrid_Columns.TeamRoleName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.TEAMROLENAME, Controls.Grids.ColumnType.TextBox, "Team Role", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header over two lines. The breakdown grid's column of the same
            ' name uses the same header text.
            Project_DIRKPIPerformanceSummaryGrid_Columns.RoleKPIReportStatusName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.ROLEKPIREPORTSTATUSNAME, Controls.Grids.ColumnType.TextBox, "Days In Role" & vbCrLf & "Performance", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The Sum summary uses "n0", so the total of project counts shows as a whole number
            ' with group separators, for example 1,204.
            Project_DIRKPIPerformanceSummaryGrid_Columns.ProjectCount = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.PROJECTCOUNT, Controls.Grids.ColumnType.Decimal, "No of" & vbCrLf & "Projects", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' "p1" is a standard .NET format that multiplies by 100 and keeps one decimal, so a
            ' stored 0.253 shows as 25.3%. The field therefore has to hold a fraction; a stored
            ' 25.3 would show as 2,530.0%. This column has no summary, while the count column
            ' beside it is summed.
            Project_DIRKPIPerformanceSummaryGrid_Columns.ProjectPercent = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.PROJECTPERCENT, Controls.Grids.ColumnType.Decimal, "%", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' The column name is the grid name and the property name joined by an underscore, all
            ' in upper case. The breakdown grid's EditProjectButton follows the same rule. The two
            ' button columns are the only ones with FullAccess and with True as the seventh
            ' argument, and both are pinned to the right.
            Project_DIRKPIPerformanceSummaryGrid_Columns.ViewDIRKPIPerformanceButton = New Controls.Grids.GridColumn("PROJECT_DIRKPIPERFORMANCESUMMARYGRID_VIEWDIRKPIPERFORMANCEBUTTON", Controls.Grids.ColumnType.Button, "DIR Performance Breakdown >>", 200, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.FullAccess, True, False, False, False, Nothing, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This grid is passed the ROLEKPIREPORTSTATUSID field in the position where the
            ' breakdown grid passes PROJECTID. Each grid names a field from its own list class, so
            ' the two values are not interchangeable.
            Me._Project_DIRKPIPerformanceSummaryGrid = New RalnoRo.WinForms.Controls.Grids.Grid("Project_DIRKPIPerformanceSummaryGrid", GetType(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns), Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.Fields.ROLEKPIREPORTSTATUSID, RalnoRo.WinForms.Security.PermissionType.FullAccess, False, False, False, False, False, False, "Days In Role Performance", False, Nothing, Nothing, Nothing, False, False)

            ' The rule from the summary grid applies here too. Every property of
            ' Project_DIRKPIPerformanceGrid_Columns has to be set before the Grid constructor at
            ' the end of this block builds the grid from the structure type.
            Project_DIRKPIPerformanceGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The breakdown grid's COLUMN_ entries repeat the summary grid's six exactly,
            ' including the width of 21 and the left pin on the error button. The two sets have to
            ' be kept in step by hand.
            Project_DIRKPIPerformanceGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_DIRKPIPerformanceGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' As in the summary grid, COLUMN_ERRORTEXT closes the literal-named block. The hidden
            ' data columns below take their names from Project_DIRKPIPerformanceList.Fields.
            Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasNoParentProject is a hidden CheckBox column here as in the summary grid. The
            ' visible HasParentProject column further down reads a separate field of the same
            ' list.
            Project_DIRKPIPerformanceGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.HASNOPARENTPROJECT, Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_DIRKPIPerformanceGrid_Columns.OfficeID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.OFFICEID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ProjectID exists only in this grid's structure. It is the field also passed as the
            ' key argument to this grid's constructor, while the summary grid has no ProjectID
            ' column at all.
            Project_DIRKPIPerformanceGrid_Columns.ProjectID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.PROJECTID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_DIRKPIPerformanceGrid_Columns.RoleKPIReportStatusID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.ROLEKPIREPORTSTATUSID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_DIRKPIPerformanceGrid_Columns.TeamRoleID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.TEAMROLEID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_DIRKPIPerformanceGrid_Columns.WorkflowTypeID = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.WORKFLOWTYPEID, Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' 220 is the largest eleventh-position value in either grid. The other visible text
            ' columns use 15, 25 or 50.
            Project_DIRKPIPerformanceGrid_Columns.ProjectFullName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.PROJECTFULLNAME, Controls.Grids.ColumnType.TextBox, "Project", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 220, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Complexity appears only in the breakdown grid and has no matching filter control on
            ' this screen.
            Project_DIRKPIPerformanceGrid_Columns.ProjectComplexityName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.PROJECTCOMPLEXITYNAME, Controls.Grids.ColumnType.TextBox, "Complexity", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The field constant OFFICEID_SERVICELINENAME and the property
            ' OfficeID_ServiceLineName keep the same underscore. The header splits "Line of" and
            ' "Service" over two lines with vbCrLf.
            Project_DIRKPIPerformanceGrid_Columns.OfficeID_ServiceLineName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.OFFICEID_SERVICELINENAME, Controls.Grids.ColumnType.TextBox, "Line of" & vbCrLf & "Service", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' OfficeName sits next to the service line column. Both are ReadOnly text columns with
            ' 25 in the eleventh position.
            Project_DIRKPIPerformanceGrid_Columns.OfficeName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.OFFICENAME, Controls.Grids.ColumnType.TextBox, "Office", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The header splits over two lines, and 15 in the eleventh position matches the
            ' complexity column.
            Project_DIRKPIPerformanceGrid_Columns.WorkflowTypeName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.WORKFLOWTYPENAME, Controls.Grids.ColumnType.TextBox, "Workflow" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is a TextBox column, yet it carries "dd MMM yyyy" in both format positions.
            ' That matches how the date pickers display their dates.
            Project_DIRKPIPerformanceGrid_Columns.CompletedDate = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.COMPLETEDDATE, Controls.Grids.ColumnType.TextBox, "Completed" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' This visible column reads HASPARENTPROJECT, while the filter check box and the
            ' hidden column use HASNOPARENTPROJECT. They are separate fields of the list, so
            ' changing one name leaves the other as it is.
            Project_DIRKPIPerformanceGrid_Columns.HasParentProject = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.HASPARENTPROJECT, Controls.Grids.ColumnType.CheckBox, "Child" & vbCrLf & "Project?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is one of two separators, each 5 wide. One splits the project fields from the
            ' team role, and the other splits the team role from its day figures.
            Project_DIRKPIPerformanceGrid_Columns.PostSeparator114981 = New Controls.Grids.GridColumn("PostSeparator114981", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TeamRoleName stands between the two separators, with the same arguments as the
            ' summary grid's TeamRoleName apart from the list its field constant comes from.
            Project_DIRKPIPerformanceGrid_Columns.TeamRoleName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.TEAMROLENAME, Controls.Grids.ColumnType.TextBox, "Team Role", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The second separator differs from the first only in its name. Both separator names
            ' are literals that repeat the property names exactly, and both are ReadOnly with no
            ' security group.
            Project_DIRKPIPerformanceGrid_Columns.PostSeparator114824 = New Controls.Grids.GridColumn("PostSeparator114824", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Only this column has two different formats. The custom pattern shows up to three
            ' decimals with group separators and drops trailing zeros, so 1234.5 reads 1,234.5 and
            ' 2 reads 2. The g3 format keeps three significant digits, so the same 1234.5 becomes
            ' 1.23E+03 and 12.345 becomes 12.3. The custom pattern is also the one given for the
            ' Sum summary.
            Project_DIRKPIPerformanceGrid_Columns.TeamRoleDays = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.TEAMROLEDAYS, Controls.Grids.ColumnType.Decimal, "Days In Role", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' "n0" rounds to a whole number for display, so a target of 12.6 shows as 13.
            Project_DIRKPIPerformanceGrid_Columns.RoleKPIDays = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.ROLEKPIDAYS, Controls.Grids.ColumnType.Decimal, "Days In Role" & vbCrLf & "KPI Target", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This column sits after the day figures and before the pinned Project Details button.
            ' It uses the same eleventh-position value, 50, as its counterpart in the summary
            ' grid.
            Project_DIRKPIPerformanceGrid_Columns.RoleKPIReportStatusName = New Controls.Grids.GridColumn(Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.ROLEKPIREPORTSTATUSNAME, Controls.Grids.ColumnType.TextBox, "Days In Role" & vbCrLf & "Performance", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Days In Role Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This button column is tied to the "Projects" security group, not "Days In Role
            ' Performance" like every other visible column. It therefore answers to a different
            ' group from the rest of the screen.
            Project_DIRKPIPerformanceGrid_Columns.EditProjectButton = New Controls.Grids.GridColumn("PROJECT_DIRKPIPERFORMANCEGRID_EDITPROJECTBUTTON", Controls.Grids.ColumnType.Button, "Project Details >>", 134, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.FullAccess, True, False, False, False, Nothing, Nothing, Nothing, "Projects", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both grid constructors share every argument except the name, the structure type and
            ' the key field. The permission, the six False flags and the Days In Role Performance
            ' group are identical. A change to how one grid is configured usually belongs in both.
            Me._Project_DIRKPIPerformanceGrid = New RalnoRo.WinForms.Controls.Grids.Grid("Project_DIRKPIPerformanceGrid", GetType(Fields.Project_DIRKPIPerformanceGrid_Columns), Common.DAL.Silos.Project_DIRKPIPerformanceList.Fields.PROJECTID, RalnoRo.WinForms.Security.PermissionType.FullAccess, False, False, False, False, False, False, "Days In Role Performance", False, Nothing, Nothing, Nothing, False, False)

            ' The list captures the two tab objects as they are at this moment. Assigning another
            ' tab later through Project_DIRKPIPerformanceSummaryTab or
            ' Project_DIRKPIPerformanceTab does not change what the strip holds. The last argument
            ' repeats the summary tab's Name, so renaming that tab means changing this string as
            ' well.
            Me._Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {Me._Project_DIRKPIPerformanceSummaryTab, Me._Project_DIRKPIPerformanceTab}, "Project_DIRKPIPerformanceSummary")
            ' This call needs _cfg, which is why the configuration is stored before any control is
            ' built. If Tabs is later replaced through its setter, the call is not repeated for
            ' the new strip.
            Me._Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#Region "Interface Fields"

        ''' <summary>
        ''' Each control has a private backing field and a public property with a plain getter and
        ''' setter. Nothing else happens on assignment, so replacing a control does not copy the
        ''' Name, flags or permissions that the constructor gave the original.
        ''' </summary>
        Private _HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This property and the next two are the ones in this file that carry an Implements clause
        ''' for IFields. The others are reached through the Fields type itself.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
            Get
                Return Me._HeaderPanelTitleLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._HeaderPanelTitleLabel = value
            End Set
        End Property

        Private _HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
            Get
                Return Me._HeaderPanelSubTitleLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._HeaderPanelSubTitleLabel = value
            End Set
        End Property

        Private _HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
            Get
                Return Me._HeaderPanelUserInfoLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._HeaderPanelUserInfoLabel = value
            End Set
        End Property

        ''' <summary>
        ''' From here on, none of the properties has an Implements clause. Code that holds only an
        ''' IFields reference cannot reach these controls unless IFields declares them elsewhere.
        ''' </summary>
        Private _FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return Me._FilterPanelClearButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                Me._FilterPanelClearButton = value
            End Set
        End Property

        ''' <summary>
        ''' A Button assigned through this setter keeps its own caption. The "&amp;Filter" access
        ''' key set in the constructor travels with the replaced object, not with the property.
        ''' </summary>
        Private _FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return Me._FilterPanelFilterButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                Me._FilterPanelFilterButton = value
            End Set
        End Property

        Private _FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._FilterPanelExpandedFilterLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._FilterPanelExpandedFilterLabel = value
            End Set
        End Property

        Private _FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._FilterPanelCollapsedFilterLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._FilterPanelCollapsedFilterLabel = value
            End Set
        End Property

        Private _FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return Me._FilterPanelCollapseButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                Me._FilterPanelCollapseButton = value
            End Set
        End Property

        Private _FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return Me._FilterPanelExpandButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                Me._FilterPanelExpandButton = value
            End Set
        End Property

        ''' <summary>
        ''' The validation label is created with an empty caption. Replacing it through this setter
        ''' drops the font and colour set in the constructor unless the new label carries its own.
        ''' </summary>
        Private _Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._Filter_ValidationLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._Filter_ValidationLabel = value
            End Set
        End Property

        ''' <summary>
        ''' AppScreenID is the only non-control property, and the only one whose type allows Nothing
        ''' as a plain value. The constructor fills it before anything else.
        ''' </summary>
        Private _AppScreenID As Integer?
        Public Property AppScreenID As Integer?
            Get
                Return Me._AppScreenID
            End Get
            Set(value As Integer?)
                Me._AppScreenID = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores any TabStrip as it is. A strip assigned here has not had
        ''' UseCustomKeyHandlers called with _cfg, and it need not contain the two tab objects
        ''' exposed by the tab properties below.
        ''' </summary>
        Private _Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
            Get
                Return Me._Tabs
            End Get
            Set(value As RalnoRo.WinForms.Layout.Tabs.TabStrip)
                Me._Tabs = value
            End Set
        End Property

        ''' <summary>
        ''' Reassigning this property changes what the getter returns, but the TabStrip built in the
        ''' constructor still holds the original tab object.
        ''' </summary>
        Private _Project_DIRKPIPerformanceSummaryTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property Project_DIRKPIPerformanceSummaryTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return Me._Project_DIRKPIPerformanceSummaryTab
            End Get
            Set(value As RalnoRo.WinForms.Layout.Tabs.Tab)
                Me._Project_DIRKPIPerformanceSummaryTab = value
            End Set
        End Property

        Private _Project_DIRKPIPerformanceTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property Project_DIRKPIPerformanceTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return Me._Project_DIRKPIPerformanceTab
            End Get
            Set(value As RalnoRo.WinForms.Layout.Tabs.Tab)
                Me._Project_DIRKPIPerformanceTab = value
            End Set
        End Property

        ''' <summary>
        ''' A button set through this property is not given the Days In Role Performance security
        ''' group. Only the constructor's button receives it.
        ''' </summary>
        Private _ExportProject_DIRKPIPerformanceSummaryButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ExportProject_DIRKPIPerformanceSummaryButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return Me._ExportProject_DIRKPIPerformanceSummaryButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                Me._ExportProject_DIRKPIPerformanceSummaryButton = value
            End Set
        End Property

        Private _ExportProject_DIRKPIPerformanceButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ExportProject_DIRKPIPerformanceButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return Me._ExportProject_DIRKPIPerformanceButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                Me._ExportProject_DIRKPIPerformanceButton = value
            End Set
        End Property

        ''' <summary>
        ''' A replacement picker does not inherit the MinValue, MaxValue, format or IsRequired set
        ''' in the constructor. Those limits live on the object, not on the property.
        ''' </summary>
        Private _DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return Me._DateFromFilterDatePicker
            End Get
            Set(value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                Me._DateFromFilterDatePicker = value
            End Set
        End Property

        Private _DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._DateFromFilterDatePicker_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._DateFromFilterDatePicker_Label = value
            End Set
        End Property

        Private _DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return Me._DateToFilterDatePicker
            End Get
            Set(value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                Me._DateToFilterDatePicker = value
            End Set
        End Property

        Private _DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._DateToFilterDatePicker_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._DateToFilterDatePicker_Label = value
            End Set
        End Property

        Private _TeamRoleIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property TeamRoleIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return Me._TeamRoleIDFilterComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                Me._TeamRoleIDFilterComboBox = value
            End Set
        End Property

        Private _TeamRoleIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TeamRoleIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._TeamRoleIDFilterComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._TeamRoleIDFilterComboBox_Label = value
            End Set
        End Property

        Private _OfficeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OfficeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return Me._OfficeIDFilterComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                Me._OfficeIDFilterComboBox = value
            End Set
        End Property

        Private _OfficeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OfficeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._OfficeIDFilterComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._OfficeIDFilterComboBox_Label = value
            End Set
        End Property

        Private _WorkflowTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property WorkflowTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return Me._WorkflowTypeIDFilterComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                Me._WorkflowTypeIDFilterComboBox = value
            End Set
        End Property

        Private _WorkflowTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property WorkflowTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._WorkflowTypeIDFilterComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._WorkflowTypeIDFilterComboBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' The check box is exposed only through this property. Its pairing with the hidden
        ''' HasNoParentProject columns rests on the shared name stem, not on any reference between
        ''' them.
        ''' </summary>
        Private _HasNoParentProjectFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property HasNoParentProjectFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
            Get
                Return Me._HasNoParentProjectFilterCheckBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox)
                Me._HasNoParentProjectFilterCheckBox = value
            End Set
        End Property

        Private _HasNoParentProjectFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HasNoParentProjectFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._HasNoParentProjectFilterCheckBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._HasNoParentProjectFilterCheckBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' This is the longest property name in the file, because the status filter alone carries
        ''' the Project_DIRKPIPerformance_ prefix.
        ''' </summary>
        Private _Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return Me._Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                Me._Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox = value
            End Set
        End Property

        Private _Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return Me._Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                Me._Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' The summary grid was built from the Shared column structure. Replacing it here does not
        ''' change that structure, and building a new Fields overwrites the Shared columns that this
        ''' grid was made from.
        ''' </summary>
        Private _Project_DIRKPIPerformanceSummaryGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property Project_DIRKPIPerformanceSummaryGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return Me._Project_DIRKPIPerformanceSummaryGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                Me._Project_DIRKPIPerformanceSummaryGrid = value
            End Set
        End Property

        ''' <summary>
        ''' As with the summary grid, the setter does not rebuild or rebind anything. A new Grid
        ''' must be built with its own structure type and key field.
        ''' </summary>
        Private _Project_DIRKPIPerformanceGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property Project_DIRKPIPerformanceGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return Me._Project_DIRKPIPerformanceGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                Me._Project_DIRKPIPerformanceGrid = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing here creates an instance of this structure; only its Shared properties are used,
        ''' and they are filled in the constructor. Each property stays Nothing until a Fields
        ''' constructor has run. Friend keeps the structure inside the assembly.
        ''' </summary>
        Friend Structure Project_DIRKPIPerformanceSummaryGrid_Columns
            ''' <summary>
            ''' Each entry is an auto-implemented Shared property, so a single value exists for the
            ''' whole process whatever the number of Fields instances. The declaration order matches
            ''' the order in which the constructor assigns them.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT() As Controls.Grids.GridColumn
            ''' <summary>
            ''' The hidden data columns start here, right after the six COLUMN_ entries.
            ''' HasNoParentProject is the only CheckBox among them; the rest are Decimal.
            ''' </summary>
            Public Shared Property HasNoParentProject() As Controls.Grids.GridColumn
            Public Shared Property OfficeID() As Controls.Grids.GridColumn
            Public Shared Property RoleKPIReportStatusID() As Controls.Grids.GridColumn
            Public Shared Property TeamRoleID() As Controls.Grids.GridColumn
            Public Shared Property WorkflowTypeID() As Controls.Grids.GridColumn
            ''' <summary>
            ''' TeamRoleName is the first visible column of the summary grid. The properties before
            ''' it hold hidden or NoAccess columns.
            ''' </summary>
            Public Shared Property TeamRoleName() As Controls.Grids.GridColumn
            Public Shared Property RoleKPIReportStatusName() As Controls.Grids.GridColumn
            ''' <summary>
            ''' ProjectCount is the only summed column in the summary grid. ProjectPercent beside it
            ''' has no summary.
            ''' </summary>
            Public Shared Property ProjectCount() As Controls.Grids.GridColumn
            Public Shared Property ProjectPercent() As Controls.Grids.GridColumn
            ''' <summary>
            ''' The button column is declared last, matching its assignment just before the summary
            ''' Grid constructor.
            ''' </summary>
            Public Shared Property ViewDIRKPIPerformanceButton() As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' This structure holds the breakdown grid's columns. The data columns take their names
        ''' from Project_DIRKPIPerformanceList.Fields, not from the summary list. As with the
        ''' summary structure, every property is Nothing until a Fields constructor assigns it.
        ''' </summary>
        Friend Structure Project_DIRKPIPerformanceGrid_Columns
            ''' <summary>
            ''' This structure repeats the summary structure's six COLUMN_ entries with the same
            ''' names. Because both structures are separate types, their Shared properties do not
            ''' share values.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON() As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT() As Controls.Grids.GridColumn
            Public Shared Property HasNoParentProject() As Controls.Grids.GridColumn
            Public Shared Property OfficeID() As Controls.Grids.GridColumn
            ''' <summary>
            ''' ProjectID is declared here and not in the summary structure. Its field constant is
            ''' also the breakdown grid's key argument.
            ''' </summary>
            Public Shared Property ProjectID() As Controls.Grids.GridColumn
            Public Shared Property RoleKPIReportStatusID() As Controls.Grids.GridColumn
            Public Shared Property TeamRoleID() As Controls.Grids.GridColumn
            Public Shared Property WorkflowTypeID() As Controls.Grids.GridColumn
            ''' <summary>
            ''' The project descriptive columns start here and run up to HasParentProject. The first
            ''' separator then divides them from the team role.
            ''' </summary>
            Public Shared Property ProjectFullName() As Controls.Grids.GridColumn
            Public Shared Property ProjectComplexityName() As Controls.Grids.GridColumn
            Public Shared Property OfficeID_ServiceLineName() As Controls.Grids.GridColumn
            Public Shared Property OfficeName() As Controls.Grids.GridColumn
            Public Shared Property WorkflowTypeName() As Controls.Grids.GridColumn
            Public Shared Property CompletedDate() As Controls.Grids.GridColumn
            Public Shared Property HasParentProject() As Controls.Grids.GridColumn
            ''' <summary>
            ''' The separator properties carry numeric suffixes that are used only as names. The
            ''' constructor gives each column a literal name equal to its property name.
            ''' </summary>
            Public Shared Property PostSeparator114981() As Controls.Grids.GridColumn
            Public Shared Property TeamRoleName() As Controls.Grids.GridColumn
            Public Shared Property PostSeparator114824() As Controls.Grids.GridColumn
            ''' <summary>
            ''' TeamRoleDays is the only column in either structure with a Sum summary and a custom
            ''' numeric pattern.
            ''' </summary>
            Public Shared Property TeamRoleDays() As Controls.Grids.GridColumn
            Public Shared Property RoleKPIDays() As Controls.Grids.GridColumn
            Public Shared Property RoleKPIReportStatusName() As Controls.Grids.GridColumn
            ''' <summary>
            ''' EditProjectButton is declared last, matching its assignment order, and is the only
            ''' column whose security group is Projects.
            ''' </summary>
            Public Shared Property EditProjectButton() As Controls.Grids.GridColumn
        End Structure

#End Region

    End Class

End Namespace
