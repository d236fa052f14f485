' Builds every control for a two-tab screen that reports quality ratings by assessor, all inside
' one constructor call. It sets up header labels, a collapsible filter panel with a required date
' range and an assessor combo box, two export buttons and two grids. Each grid's columns are first
' stored in shared properties of a nested structure. Only then is the Grid created from that
' structure's type, so those assignments must stay ahead of each Grid construction. The tabs go
' into a TabStrip last, because the strip's list needs both Tab objects to exist. Only the three
' header labels are exposed through IFields; everything else is reached through this concrete
' class.
#Region "Imports"

Imports RalnoRo

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Lines
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


#End Region

Namespace ProjectQuality_AssessorPerformance.Details

  ''' <summary>
  ''' Holds control definitions only: no event handlers are attached and no data is loaded here, so
  ''' any behaviour for these controls has to be wired by the code that consumes the properties.
  ''' </summary>
  Public Class Fields : Implements IFields

#Region "Class Variables"

    ''' <summary>
    ''' Stored so the constructor's final step can pass it to the tab strip's custom key handling;
    ''' that is the only place this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

    ' Non Data Provider Filter Controls (Use either a unique "Name" or Index value)

    Public Property HeaderPanelTitleLabel As Label _
      Implements IFields.HeaderPanelTitleLabel

    ''' <summary>
    ''' Given a font and colour but no caption, so it shows no text until a caption is assigned
    ''' elsewhere.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label _
      Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' The three header labels above are the only members that implement IFields. Code holding just
    ''' the interface cannot see the filter, tab, export or grid properties below.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label _
      Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The filter-panel controls are plain properties with no interface mapping. Unlike the tabs,
    ''' grids and filter inputs, none of these buttons is given a Name.
    ''' </summary>
    Public Property FilterPanelClearButton As Button

    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label

    Public Property FilterPanelCollapsedFilterLabel As Label

    Public Property FilterPanelCollapseButton As Button

    Public Property FilterPanelExpandButton As Button

    ''' <summary>
    ''' Created empty and styled in the constructor. The filter panel's validation text is written
    ''' into this label.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label


    ''' <summary>
    ''' Nullable, so a screen without an ID can be represented. This class gives it a fixed starting
    ''' value at declaration and never changes it afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? _
      = 5352


    'Tabs
    Public Property Tabs As TabStrip

    ''' <summary>
    ''' Both tab properties must be assigned before Tabs is built, because the TabStrip receives
    ''' these exact instances in its list.
    ''' </summary>
    Public Overloads Property ProjectQuality_ByAssessorTab As Tab

    Public Overloads Property ProjectQuality_ReportTab As Tab

    'Export Buttons
    Public Property ExportProjectQuality_ByAssessorButton As Button
    ''' <summary>
    ''' Both export buttons are created with IsDataAction set to False and sit in the same "QA
    ''' Reporting" security group as the tabs.
    ''' </summary>
    Public Property ExportProjectQuality_AssessorBreakdownButton As Button

    'Date From
    Public Property DateFromFilterDatePicker As DatePicker

    ''' <summary>
    ''' Each date picker has a companion label property named after it with a "_Label" suffix; the
    ''' combo box below follows the same pattern.
    ''' </summary>
    Public Property DateFromFilterDatePicker_Label As Label

    'Date To
    Public Property DateToFilterDatePicker As DatePicker

    Public Property DateToFilterDatePicker_Label As Label

    'Assessor
    Public Property ProjectQuality_Report_CompletedByUIDFilterComboBox As ComboBox

    ''' <summary>
    ''' Labels the assessor combo box. Unlike the two date labels, it gets no ForeColor, so it keeps
    ''' the control's default colour.
    ''' </summary>
    Public Property ProjectQuality_Report_CompletedByUIDFilterComboBox_Label As Label

    'Grids
    Public Overloads Property ProjectQuality_ByAssessorGrid As Grid

    ''' <summary>
    ''' The two grids are built in the constructor from the column structures at the end of the
    ''' class. Their definitions are shared across all Fields instances, not owned by one.
    ''' </summary>
    Public Overloads Property ProjectQuality_ReportGrid As Grid


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Every call creates a fresh set of controls for this instance. Because the grid column
    ''' definitions are Shared, a second Fields instance replaces the column objects seen through
    ''' both structures for all instances.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

      ' Must be stored before the last constructor step, which hands it to the tab strip.
      _cfg = configuration

      ' The title caption is fixed here; only the subtitle is left blank for later text.
      HeaderPanelTitleLabel = New Label() _
          With {
              .Font = StyleHelper.GetFont(14, False, False),
              .ForeColor = Color.White,
              .Caption = "QA Assessor Performance"
          }

      HeaderPanelSubTitleLabel = New Label() With
          {
              .Font = StyleHelper.GetFont(12, False, False),
              .ForeColor = Color.Yellow
          }


      ' The caption is computed once at construction from the current user's display name and
      ' role, joined by " - ". For a user "X" with role "Y" it reads "X - Y", and it does not
      ' refresh if the current user changes later.
      HeaderPanelUserInfoLabel = New Label() _
          With {
              .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
              .AutoSize = False,
              .Font = StyleHelper.GetFont(8.25, False, False),
              .ForeColor = Color.White,
              .TextAlignment = ContentAlignment.TopRight
          }

      ' The expanded and collapsed states each get their own "Filters" label; the collapsed one is
      ' drawn with vertical text orientation.
      FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters",
          .Font = StyleHelper.GetFont(14, False, False),
          .ForeColor = Color.White}

      FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters",
          .Font = StyleHelper.GetFont(14, False, False),
          .ForeColor = Color.White,
          .TextOrientation = Orientation.Vertical}

      ' The collapse and expand buttons are separate controls rather than one toggling caption.
      ' Like the other filter-panel buttons, each is 29 high.
      FilterPanelCollapseButton = New Button() With
      {
          .Caption = "<<",
          .Height = 29
      }

      FilterPanelExpandButton = New Button() With
      {
          .Caption = ">>",
          .Height = 29
      }

      ' The ampersand in "&Filter" and "C&lear" follows the WinForms mnemonic convention, marking
      ' F and l as access keys rather than showing a literal "&".
      FilterPanelFilterButton = New Button() With
      {
          .Caption = "&Filter",
          .Height = 29
      }
      FilterPanelClearButton = New Button() With
      {
          .Caption = "C&lear",
          .Height = 29
      }


      ' The caption starts empty, so the label shows nothing until validation text is written into
      ' it.
      Filter_ValidationLabel = New Label() _
      With {
          .Caption = "",
        .Font = StyleHelper.GetFont(8, True, False),
          .ForeColor = Color.FromArgb(255, 247, 91)
      }

      ' ControlPermissions is a member of the already-created control. A VB object initializer can
      ' only assign members directly, so these nested settings have to be made as separate
      ' statements after construction.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed


      ' The Name "ProjectQuality_ByAssessor" is repeated as a literal in the TabStrip call at the
      ' end of the constructor, so renaming the tab means changing both places.
      ProjectQuality_ByAssessorTab = New Tab With {.Name = "ProjectQuality_ByAssessor",
                                                   .Caption = "QA By Assessor"}
      ' Both tabs, both export buttons and nearly every visible grid column use the same "QA
      ' Reporting" security group.
      ProjectQuality_ByAssessorTab.ControlPermissions.SecurityGroup = "QA Reporting"
      ProjectQuality_ReportTab = New Tab With {.Name = "ProjectQuality_Report",
         .Caption = "QA Breakdown"}
      ProjectQuality_ReportTab.ControlPermissions.SecurityGroup = "QA Reporting"

      ' Under the mnemonic convention, "Q&A" displays as "QA" with A as the access key. The
      ' breakdown button below uses B in the same way.
      ExportProjectQuality_ByAssessorButton = New Button With {.Caption = "Export Q&A By Assessor to Excel", .Name = "ExportProjectQuality_ByAssessor", .Height = 29, .IsDataAction = False}
      ExportProjectQuality_ByAssessorButton.ControlPermissions.SecurityGroup = "QA Reporting"
      ExportProjectQuality_AssessorBreakdownButton = New Button With {.Caption = "Export QA &Breakdown to Excel", .Name = "ExportProjectQuality_AssessorBreakdown", .Height = 29, .IsDataAction = False}
      ExportProjectQuality_AssessorBreakdownButton.ControlPermissions.SecurityGroup = "QA Reporting"

      ' Required and marked as a filter. The display format matches the one used for the breakdown
      ' grid's completed-date column. The bounds are written as strings, and "01/01/1900" reads
      ' the same in day-first and month-first order.
      DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker",
          .FormatString = "dd MMM yyyy",
          .IsRequired = True,
                                        .MinValue = "01/01/1900",
                                      .MaxValue = "01/01/2050",
          .IsFilter = True,
          .Height = 23}
      DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed
      ' The trailing " *" in the caption marks the matching date picker as required (IsRequired is
      ' True on it).
      DateFromFilterDatePicker_Label = New Label With {
          .IsFilterLabel = True,
          .ForeColor = Color.White,
          .Caption = "Project Completed Date From: *"}
      DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed

      ' Configured exactly like the From picker. Nothing in this class checks that From precedes
      ' To.
      DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker",
          .FormatString = "dd MMM yyyy",
          .IsRequired = True,
                                        .MinValue = "01/01/1900",
                                      .MaxValue = "01/01/2050",
          .IsFilter = True,
          .Height = 23}
      DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed
      DateToFilterDatePicker_Label = New Label With {
          .IsFilterLabel = True,
          .ForeColor = Color.White,
          .Caption = "Project Completed Date To: *"}
      DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed

      ' Marked as a filter but not as required, unlike the two date pickers. No items are loaded
      ' into it here.
      ProjectQuality_Report_CompletedByUIDFilterComboBox = New ComboBox() With {
          .Name = "ProjectQuality_Report_CompletedByUIDFilterComboBox",
          .IsFilter = True,
          .Height = 23}
      ProjectQuality_Report_CompletedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed
      ProjectQuality_Report_CompletedByUIDFilterComboBox_Label = New Label With {
          .IsFilterLabel = True,
          .Caption = "Assessor:"}
      ProjectQuality_Report_CompletedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ChangesAllowed

      ' The six COLUMN_* entries are hidden text columns that appear identically in both grids.
      ' They are built from literal names rather than data-field constants.
      ProjectQuality_ByAssessorGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ByAssessorGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ByAssessorGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The only bookkeeping column with a width-like value (21) and a left pin. Like the other
      ' five, it is hidden.
      ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Hidden numeric column for the assessor ID. The same field is passed to the Grid
      ' constructor below as its key field.
      ProjectQuality_ByAssessorGrid_Columns.CompletedByUID = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.COMPLETEDBYUID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ByAssessorGrid_Columns.CompletedUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.COMPLETEDUSERDISPLAYNAME, ColumnType.Text, "Assessor", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 152, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Separator columns use literal, unique names, type Separator and a 5 in the slot that
      ' numeric columns use for 60 or 90. They split the visible columns into groups.
      ProjectQuality_ByAssessorGrid_Columns.PostSeparator119130 = New GridColumn("PostSeparator119130", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' "n0" shows a whole number with group separators. Under an English culture, 1234 appears as
      ' "1,234".
      ProjectQuality_ByAssessorGrid_Columns.TotalRatingCount = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.TOTALRATINGCOUNT, ColumnType.Number, "Total Quality" & vbCrLf & "Assessments", 60, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      ProjectQuality_ByAssessorGrid_Columns.PostSeparator119187 = New GridColumn("PostSeparator119187", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Both format strings give two decimals. Under an English culture, 1234.567 becomes
      ' "1,234.57", and 3.456 becomes "3.46".
      ProjectQuality_ByAssessorGrid_Columns.AverageQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.AVERAGEQUALITYRATING, ColumnType.Number, "Avg Quality" & vbCrLf & "Rating", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ProjectQuality_ByAssessorGrid_Columns.PostSeparator119174 = New GridColumn("PostSeparator119174", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ByAssessorGrid_Columns.AverageWorkQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.AVERAGEWORKQUALITYRATING, ColumnType.Number, "Avg Quality" & vbCrLf & "of Work", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ProjectQuality_ByAssessorGrid_Columns.AveragePaperQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.AVERAGEPAPERQUALITYRATING, ColumnType.Number, "Avg Quality" & vbCrLf & "of Working Paper", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ProjectQuality_ByAssessorGrid_Columns.AverageCommsQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.AVERAGECOMMSQUALITYRATING, ColumnType.Number, "Avg Comms &" & vbCrLf & "Critical Thinking", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ProjectQuality_ByAssessorGrid_Columns.PostSeparator119131 = New GridColumn("PostSeparator119131", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The peer-group columns mirror the assessor averages above, with the same width, alignment
      ' and two-decimal formats, so the two sets line up side by side.
      ProjectQuality_ByAssessorGrid_Columns.AveragePeerGroupQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.AVERAGEPEERGROUPQUALITYRATING, ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality Rating", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ProjectQuality_ByAssessorGrid_Columns.PostSeparator119173 = New GridColumn("PostSeparator119173", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ByAssessorGrid_Columns.AveragePeerGroupWorkQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.AVERAGEPEERGROUPWORKQUALITYRATING, ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality of Work", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ProjectQuality_ByAssessorGrid_Columns.AveragePeerGroupPaperQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.AVERAGEPEERGROUPPAPERQUALITYRATING, ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality of Working Paper", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ProjectQuality_ByAssessorGrid_Columns.AveragePeerGroupCommsQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.AVERAGEPEERGROUPCOMMSQUALITYRATING, ColumnType.Number, "Avg Peer Group" & vbCrLf & "Comms & Critical Thinking", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ' Button column pinned to the right, so it stays visible while scrolling. Its caption
      ' matches the Breakdown tab's caption. The first boolean argument is True only on this
      ' column and on the breakdown grid's project button.
      ProjectQuality_ByAssessorGrid_Columns.EditProjectQuality_AssessorPerformanceButton = New GridColumn("PROJECTQUALITY_BYASSESSORGRID_EDITPROJECTQUALITY_ASSESSORPERFORMANCEBUTTON", ColumnType.Button, "QA Breakdown >>", 115, PinnedColumnPosition.Right, PermissionType.ChangesAllowed, True, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The key argument is written as Fields.CompletedByUID, while the column above uses
      ' Fields.COMPLETEDBYUID. VB identifiers are case-insensitive, so both refer to the same
      ' member.
      ProjectQuality_ByAssessorGrid =  New Grid _
                                     (
                                       "ProjectQuality_ByAssessorGrid",
                                       GetType(ProjectQuality_ByAssessorGrid_Columns),
                                       TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.Fields.CompletedByUID,
                                       PermissionType.ChangesAllowed,
                                       False,  ' CanDelete
                                       False,  ' CanInsert
                                       False,  ' IsToolBar
                                       False,  ' ShowRowNumbers,
                                       False,  ' ShowFieldChooser
                                       False,  ' UseDataNavigator
                                       "QA Reporting",
                                       False,  'UseLocalTranslations
                                       Nothing,
                                       Nothing,
                                       Nothing,
                                       False,
                                       False
                                     )

      ' The breakdown grid repeats the same six hidden bookkeeping columns in the same order as
      ' the by-assessor grid.
      ProjectQuality_ReportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.CompletedByUID = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.COMPLETEDBYUID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' ProjectID is hidden but present in every row. The grid's key is ProjectQualityID, not
      ' ProjectID, so several rows can share one project.
      ProjectQuality_ReportGrid_Columns.ProjectID = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PROJECTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.ProjectQualityID = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PROJECTQUALITYID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.CompletedUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.COMPLETEDUSERDISPLAYNAME, ColumnType.Text, "Assessor", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 152, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.QualityTeamRoleName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.QUALITYTEAMROLENAME, ColumnType.Text, "Assessment" & vbCrLf & "Role", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.PostSeparator119168 = New GridColumn("PostSeparator119168", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.ProjectFullName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PROJECTFULLNAME, ColumnType.Text, "Project", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 220, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Declared as a Text column but given the same "dd MMM yyyy" format as the date pickers.
      ' That format gives a two-digit day, an abbreviated month name and a four-digit year, and
      ' the value is centred.
      ProjectQuality_ReportGrid_Columns.ProjectCompletedDate = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PROJECTCOMPLETEDDATE, ColumnType.Text, "Project" & vbCrLf & "Completed Date", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ProjectQuality_ReportGrid_Columns.PostSeparator119157 = New GridColumn("PostSeparator119157", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.TeamMemberUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.Text, "Team Member", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 152, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.TeamRoleName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.TEAMROLENAME, ColumnType.Text, "Team Role", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.JobTitleName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.JOBTITLENAME, ColumnType.Text, "Job" & vbCrLf & "Title", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.JobTitleGroupName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.JOBTITLEGROUPNAME, ColumnType.Text, "Job Title" & vbCrLf & "Peer Group", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.ParentUserGroupName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PARENTUSERGROUPNAME, ColumnType.Text, "Group", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.LocationName = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.LOCATIONNAME, ColumnType.Text, "Current Work" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.PostSeparator119160 = New GridColumn("PostSeparator119160", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Uses the same two-decimal formats as the averages in the by-assessor grid, so the two tabs
      ' show matching averages.
      ProjectQuality_ReportGrid_Columns.AverageQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.AVERAGEQUALITYRATING, ColumnType.Number, "Avg Quality" & vbCrLf & "Rating", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      ProjectQuality_ReportGrid_Columns.PostSeparator119178 = New GridColumn("PostSeparator119178", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The custom format allows up to three decimals and drops trailing zeros, while "g3" keeps
      ' three significant digits. A rating of 4.5 shows as "4.5" under both, but 1234 shows as
      ' "1,234" with the custom format and "1.23E+03" with "g3".
      ProjectQuality_ReportGrid_Columns.WorkQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.WORKQUALITYRATING, ColumnType.Number, "Quality of" & vbCrLf & "Work", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ProjectQuality_ReportGrid_Columns.PaperQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PAPERQUALITYRATING, ColumnType.Number, "Quality of" & vbCrLf & "Working Paper", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ProjectQuality_ReportGrid_Columns.CommsQualityRating = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.COMMSQUALITYRATING, ColumnType.Number, "Comms & Critical" & vbCrLf & "Thinking", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ' The short notes are visible in a Text column. The full notes on the next line are loaded
      ' as a hidden column, so they stay in the row data without taking grid space.
      ProjectQuality_ReportGrid_Columns.ShortAssessmentNotes = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.SHORTASSESSMENTNOTES, ColumnType.Text, "Assessment Notes", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 103, Nothing, Nothing, "QA Reporting", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQuality_ReportGrid_Columns.AssessmentNotes = New GridColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.ASSESSMENTNOTES, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The only column in either grid that uses the "Projects" security group instead of "QA
      ' Reporting". Like the by-assessor button, it is pinned to the right.
      ProjectQuality_ReportGrid_Columns.EditProjectButton = New GridColumn("PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON", ColumnType.Button, "Project Details >>", 134, PinnedColumnPosition.Right, PermissionType.ChangesAllowed, True, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Keyed on ProjectQualityID (case-insensitively the same member as the PROJECTQUALITYID
      ' column), so each assessment row is identified by that ID. Its flags mirror the first grid:
      ' no delete, no insert, no toolbar and no row numbers.
      ProjectQuality_ReportGrid = New Grid _
   (
     "ProjectQuality_ReportGrid",
     GetType(ProjectQuality_ReportGrid_Columns),
     TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.ProjectQualityID,
     PermissionType.ChangesAllowed,
     False,  ' CanDelete
     False,  ' CanInsert
     False,  ' IsToolBar
     False,  ' ShowRowNumbers,
     False,  ' ShowFieldChooser
     False,  ' UseDataNavigator
     "QA Reporting",
     False,  'UseLocalTranslations
     Nothing,
     Nothing,
     Nothing,
     False,
     False
   )

      ' Built last because it needs both Tab instances. The final string argument matches the
      ' by-assessor tab's Name.
      Tabs = New TabStrip(New List(Of Tab) From _
                                  {
                                    ProjectQuality_ByAssessorTab,
                                    ProjectQuality_ReportTab
                                    }, "ProjectQuality_ByAssessor")
      ' The only use of the stored configuration in this class. It is applied after the strip
      ' exists, since it is called on the strip itself.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

#Region "Grid Columns"

    ''' <summary>
    ''' Used only as a holder for Shared column properties; no instance of it is created here. The
    ''' Grid receives its type, so these properties must be filled before the Grid is constructed.
    ''' </summary>
    Friend Structure ProjectQuality_ByAssessorGrid_Columns

      ''' <summary>
      ''' Each property is shared across all Fields instances and is reassigned whenever a new
      ''' Fields is constructed.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn
      Public Shared Property CompletedByUID As GridColumn
      Public Shared Property CompletedUserDisplayName As GridColumn
      Public Shared Property PostSeparator119130 As GridColumn
      Public Shared Property TotalRatingCount As GridColumn
      ''' <summary>
      ''' The numeric part of each PostSeparator name only keeps the names distinct within the
      ''' structure.
      ''' </summary>
      Public Shared Property PostSeparator119187 As GridColumn
      Public Shared Property AverageQualityRating As GridColumn
      Public Shared Property PostSeparator119174 As GridColumn
      Public Shared Property AverageWorkQualityRating As GridColumn
      Public Shared Property AveragePaperQualityRating As GridColumn
      Public Shared Property AverageCommsQualityRating As GridColumn
      Public Shared Property PostSeparator119131 As GridColumn
      Public Shared Property AveragePeerGroupQualityRating As GridColumn
      Public Shared Property PostSeparator119173 As GridColumn
      Public Shared Property AveragePeerGroupWorkQualityRating As GridColumn
      Public Shared Property AveragePeerGroupPaperQualityRating As GridColumn
      Public Shared Property AveragePeerGroupCommsQualityRating As GridColumn
      Public Shared Property EditProjectQuality_AssessorPerformanceButton As GridColumn

    End Structure

    ''' <summary>
    ''' Same pattern as the by-assessor structure: Shared column properties filled in the
    ''' constructor just before the breakdown Grid is created with this type.
    ''' </summary>
    Friend Structure ProjectQuality_ReportGrid_Columns

      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn
      ''' <summary>
      ''' CompletedByUID, ProjectID and ProjectQualityID are the hidden identifier columns;
      ''' ProjectQualityID serves as the grid's key.
      ''' </summary>
      Public Shared Property CompletedByUID As GridColumn
      Public Shared Property ProjectID As GridColumn
      Public Shared Property ProjectQualityID As GridColumn
      Public Shared Property CompletedUserDisplayName As GridColumn
      Public Shared Property QualityTeamRoleName As GridColumn
      Public Shared Property PostSeparator119168 As GridColumn
      Public Shared Property ProjectFullName As GridColumn
      Public Shared Property ProjectCompletedDate As GridColumn
      Public Shared Property PostSeparator119157 As GridColumn
      Public Shared Property TeamMemberUserDisplayName As GridColumn
      Public Shared Property TeamRoleName As GridColumn
      Public Shared Property JobTitleName As GridColumn
      Public Shared Property JobTitleGroupName As GridColumn
      Public Shared Property ParentUserGroupName As GridColumn
      Public Shared Property LocationName As GridColumn
      Public Shared Property PostSeparator119160 As GridColumn
      Public Shared Property AverageQualityRating As GridColumn
      Public Shared Property PostSeparator119178 As GridColumn
      Public Shared Property WorkQualityRating As GridColumn
      Public Shared Property PaperQualityRating As GridColumn
      Public Shared Property CommsQualityRating As GridColumn
      Public Shared Property ShortAssessmentNotes As GridColumn
      Public Shared Property AssessmentNotes As GridColumn
      Public Shared Property EditProjectButton As GridColumn

    End Structure

#End Region

  End Class

End Namespace
