Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Utilities
Imports TELRAREL.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace EventLog.List
	''' <summary>
	''' Builds every control, column and grid for the event log list in the constructor. Nothing is
	''' created lazily, so all properties are set once New returns.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Kept only to hand to the tab strip's key handlers at the end of the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region "Base Fields"
		''' <summary>
		''' The three header labels satisfy IFields; View places title and user info on the header's
		''' first row and the subtitle on its second.
		''' </summary>
		Public Overloads Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Overloads Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Public Overloads Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

		''' <summary>
		''' View places these: the collapse button and expanded label go in the expanded column, the
		''' expand button and vertical label in the collapsed one, and Clear and Filter go below the
		''' filters.
		''' </summary>
		Public Overloads Property FilterPanelClearButton As Buttons.Button
		Public Overloads Property FilterPanelFilterButton As Buttons.Button
		Public Overloads Property FilterPanelExpandedFilterLabel As Labels.Label
		Public Overloads Property FilterPanelCollapsedFilterLabel As Labels.Label
		Public Overloads Property FilterPanelCollapseButton As Buttons.Button
		Public Overloads Property FilterPanelExpandButton As Buttons.Button

		'Adding a secondary filter label to notify users if there is no data
		Public Overloads Property Filter_ValidationLabel As Labels.Label

#End Region

#Region "Overloaded Base Fields"
		''' <summary>
		''' The tab strip holds the single GridTab; its tab dock fills View's content column.
		''' </summary>
		Public Overloads Property Tabs As TabStrip

		Public Overloads Property GridTab As Tab
#End Region

#Region "Filter Fields"
		''' <summary>
		''' Refresh_Grid reads this value as one day: its date part is the lower bound and the next
		''' midnight is the upper bound.
		''' </summary>
		Public Overloads Property EventDateFilterDatePicker As DateTimePickers.DatePicker

		''' <summary>
		''' Each filter control has a _Label companion with IsFilterLabel set and white text; View
		''' stacks each label directly above its control.
		''' </summary>
		Public Overloads Property EventDateFilterDatePicker_Label As Labels.Label

		''' <summary>
		''' Its selected value goes straight to EventLog_List.Get, as does the job combo's.
		''' </summary>
		Public Overloads Property FilterEventStatusIDFilterComboBox As ComboBoxes.ComboBox

		Public Overloads Property FilterEventStatusIDFilterComboBox_Label As Labels.Label

		''' <summary>
		''' Filled with schedulers by RefreshMainFilters; Refresh_Grid does not read its value.
		''' </summary>
		Public Overloads Property SchedulerIDFilterComboBox As ComboBoxes.ComboBox

		Public Overloads Property SchedulerIDFilterComboBox_Label As Labels.Label

		''' <summary>
		''' Its selected value is converted with CInt in Refresh_Grid and compared with each row's
		''' schedule, so rows are narrowed on the client, not in the query.
		''' </summary>
		Public Overloads Property ScheduleIDFilterComboBox As ComboBoxes.ComboBox

		Public Overloads Property ScheduleIDFilterComboBox_Label As Labels.Label

		Public Overloads Property JobIDFilterComboBox As ComboBoxes.ComboBox

		Public Overloads Property JobIDFilterComboBox_Label As Labels.Label

		''' <summary>
		''' When ticked, Refresh_Grid drops every row whose schedule is null.
		''' </summary>
		Public Overloads Property IsScheduledFilterCheckBox As CheckBoxes.CheckBox

		Public Overloads Property IsScheduledFilterCheckBox_Label As Labels.Label

		''' <summary>
		''' Refresh_Grid searches the event name, parameter text and notes columns for this text,
		''' ignoring case.
		''' </summary>
		Public Overloads Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox

		Public Overloads Property DBSearchTextFilterTextBox_Label As Labels.Label
#End Region

		''' <summary>
		''' Bound to the filtered table in Refresh_Grid; its columns are the Grid_Columns properties
		''' set in the constructor.
		''' </summary>
		Public Overloads Property Grid As Grids.Grid

		''' <summary>
		''' Order matters here. Every Grid_Columns property must be assigned before the Grid is
		''' built from that type, and the tab strip is built last from GridTab.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			HeaderPanelTitleLabel = New Labels.Label With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Event Log"}
			' The subtitle gets no caption here, so it shows empty until another part of the
			' screen sets one.
			HeaderPanelSubTitleLabel = New Labels.Label With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
				.ForeColor = System.Drawing.Color.Yellow}

			' The caption is built once, at construction. A later change to the current user's
			' name or role does not update it.
			HeaderPanelUserInfoLabel = New Labels.Label With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
				.ForeColor = System.Drawing.Color.White,
				.TextAlignment = ContentAlignment.TopRight}

			FilterPanelExpandedFilterLabel = New Labels.Label With {
				.Caption = "Filters",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = System.Drawing.Color.White}
			' This label matches the expanded one except for vertical text orientation.
			FilterPanelCollapsedFilterLabel = New Labels.Label With {
				.Caption = "Filters",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = System.Drawing.Color.White,
				.TextOrientation = System.Windows.Forms.Orientation.Vertical}
			' All four panel buttons are 29 high, the same as the control rows View gives each
			' filter; View puts each toggle button in a 30 wide cell of a 41 high row.
			FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}
			' The & marks the Alt access key: Alt+F filters and Alt+L clears (BusinessLogic.KeyDown).
			FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}

			'Adding a secondary filter label to notify users if there is no data
			Filter_ValidationLabel = New Labels.Label With {
				.Caption = "",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
				.ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

			' The three panel labels get Full design permission; every filter control and its
			' label below gets the same.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Full

			' The name "Grid" is the key the tab strip starts on and View selects by; "System" is
			' also the security group given to the grid and its visible columns.
			GridTab = New Tab With {.Name = "Grid", .Caption = "Event Log"}
			GridTab.ControlPermissions.SecurityGroup = "System"

			' The date picks one day of events; Clear sets it back to the system date.
			EventDateFilterDatePicker = New DateTimePickers.DatePicker With {
				.Name = "EventDateFilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.MinValue = "01/01/1900",
				.MaxValue = "01/01/2050",
				.IsFilter = True,
				.Height = 23}
			EventDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Full
			EventDateFilterDatePicker_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Event Date:"}
			EventDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			' The combos are built empty; RefreshMainFilters fills status and scheduler with
			' Initialize, passing the ID as the value field and the name as the display field.
			FilterEventStatusIDFilterComboBox = New ComboBoxes.ComboBox With {
				.Name = "FilterEventStatusIDFilterComboBox",
				.IsFilter = True,
				.Height = 23}
			FilterEventStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			FilterEventStatusIDFilterComboBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Event Status:"}
			FilterEventStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			SchedulerIDFilterComboBox = New ComboBoxes.ComboBox With {
				.Name = "SchedulerIDFilterComboBox",
				.IsFilter = True,
				.Height = 23}
			SchedulerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			SchedulerIDFilterComboBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Scheduler:"}
			SchedulerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			' Nothing in this class fills the schedule and job combos; they start empty.
			ScheduleIDFilterComboBox = New ComboBoxes.ComboBox With {
				.Name = "ScheduleIDFilterComboBox",
				.IsFilter = True,
				.Height = 23}
			ScheduleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			ScheduleIDFilterComboBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Schedule:"}
			ScheduleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			JobIDFilterComboBox = New ComboBoxes.ComboBox With {
				.Name = "JobIDFilterComboBox",
				.IsFilter = True,
				.Height = 23}
			JobIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			JobIDFilterComboBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Job:"}
			JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			IsScheduledFilterCheckBox = New CheckBoxes.CheckBox With {
				.Name = "IsScheduledFilterCheckBox",
				.IsFilter = True,
				.Height = 23}
			IsScheduledFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			IsScheduledFilterCheckBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Scheduled?:"}
			IsScheduledFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			' Its Value is read through CStr, and a null or empty result turns off the text
			' search.
			DBSearchTextFilterTextBox = New TextBoxes.NonMaskedTextBox With {
				.Name = "DBSearchTextFilterTextBox",
				.IsFilter = True,
				.Height = 23}
			DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			DBSearchTextFilterTextBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Search:"}
			DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

			' Of the 25 arguments, the third and fourth hold header text and width where given,
			' the fifth the pinned side and the sixth the permission type. These first six columns
			' use None for permission and carry no header text.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The error button column is the only one pinned left, at 21 wide; Refresh_Grid sets
			' its design permission to InvisibleAndDisabled before each bind.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' EventLogID is the grid's key; JobID is what the two job buttons act on.
			Grid_Columns.EventLogID = New GridColumn(Silos.EventLog_List.Fields.EVENTLOGID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The ID columns are numeric with no header text and PermissionType.None, unlike the
			' ViewOnly data columns that follow.
			Grid_Columns.JobID = New GridColumn(Silos.EventLog_List.Fields.JOBID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' ScheduleID is the column Refresh_Grid compares with the schedule combo and tests for
			' null when scheduled-only is ticked.
			Grid_Columns.ScheduleID = New GridColumn(Silos.EventLog_List.Fields.SCHEDULEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(Silos.EventLog_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The date-time columns are Text columns carrying the custom format "dd MMM yyyy
			' HH:mm" in two later arguments. HH is the 24-hour clock, so a 2:05 pm start shows its
			' time as 14:05. The fourteenth argument, "System", is the same group string used for
			' the tab and grid.
			Grid_Columns.StartLocalDateTime = New GridColumn(Silos.EventLog_List.Fields.STARTLOCALDATETIME, ColumnType.Text, "Start Date/Time", 140, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			Grid_Columns.EndLocalDateTime = New GridColumn(Silos.EventLog_List.Fields.ENDLOCALDATETIME, ColumnType.Text, "End Date/Time", 140, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			Grid_Columns.EventName = New GridColumn(Silos.EventLog_List.Fields.EVENTNAME, ColumnType.Text, "Event", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 100, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The vbCrLf puts the header on two lines. The "n0" format rounds to whole numbers
			' with group separators, so 3725.4 seconds shows as 3,725 in a culture using commas.
			Grid_Columns.EventSeconds = New GridColumn(Silos.EventLog_List.Fields.EVENTSECONDS, ColumnType.Numeric, "Duration" & vbCrLf & "(secs)", 60, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Pinned right together with the three button columns, so these stay in view when the
			' grid scrolls sideways.
			Grid_Columns.CompositeEventStatusName = New GridColumn(Silos.EventLog_List.Fields.COMPOSITEEVENTSTATUSNAME, ColumnType.Text, "Event Status", Nothing, PinnedColumnPosition.Right, PermissionType.ViewOnly, False, False, False, False, 55, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The job buttons change the job's row (a data action); the edit button only opens the event.
			Grid_Columns.DBScheduleJob_ResetButton = New GridColumn("GRID_DBSCHEDULEJOB_RESETBUTTON", ColumnType.Button, "Reset Job", 80, PinnedColumnPosition.Right, PermissionType.Full, False, True, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.DBScheduleJob_ClearBlockedUntilDateTimeButton = New GridColumn("GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON", ColumnType.Button, "Unblock Job", 90, PinnedColumnPosition.Right, PermissionType.Full, False, True, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.EditEventLogButton = New GridColumn("GRID_EDITEVENTLOGBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The columns come from the shared Grid_Columns properties, so every assignment stays
			' above this line. The key field matches the hidden EventLogID column.
			Grid = New Grids.Grid("Grid", GetType(Grid_Columns), Silos.EventLog_List.Fields.EVENTLOGID, PermissionType.Full, False, False, False, False, False, False, "System", False, Nothing, Nothing, Nothing, False, False)

			' "Grid" selects the starting tab by name and must equal GridTab.Name.
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
			' Hands the configuration to the tab strip's custom key handlers; this is the only use
			' of _cfg in the class.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

#Region "Grid Property"
		''' <summary>
		''' Every member is Shared, so there is one set of columns per process, not per screen.
		''' </summary>
		Friend Structure Grid_Columns
			''' <summary>
			''' The constructor assigns every one of these anew, so after a second Fields is built
			''' all properties hold that screen's columns.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property EventLogID As GridColumn
			Public Shared Property JobID As GridColumn
			Public Shared Property ScheduleID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property StartLocalDateTime As GridColumn
			Public Shared Property EndLocalDateTime As GridColumn
			Public Shared Property EventName As GridColumn
			Public Shared Property EventSeconds As GridColumn
			Public Shared Property CompositeEventStatusName As GridColumn
			Public Shared Property DBScheduleJob_ResetButton As GridColumn
			Public Shared Property DBScheduleJob_ClearBlockedUntilDateTimeButton As GridColumn
			Public Shared Property EditEventLogButton As GridColumn
		End Structure
#End Region
	End Class
End Namespace
