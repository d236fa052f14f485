' Runs the KPI performance details screen: a shared filter panel, three result tabs (summary,
' summary by complexity, and one row per project), an Excel export for each tab, and drill-down
' buttons on the grids. Changing any filter clears all three grids' cached data, hides the content
' panel and recomputes button state. The grids fill again only when the Filter button (or Alt+F)
' clears the caches and calls _cfg.Refresh, which leads into the per-tab RefreshGrids handlers.
' Drill-down buttons open another instance of this screen on a deeper tab, carrying the current
' filters plus the row's key, or open the project details screen. Screen-level failures in the
' event handlers go through SetAbortAndClose, and a Finally block passes them on to
' MainForm.ScreenCriticalError.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Reports
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Project_DIHKPIPerformance.Common.Functions
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports WFSEC = RalnoRo.WinForms.Security

Namespace Project_DIHKPIPerformance.Details

	Public Class BusinessLogic

#Disable Warning IDE1006 ' Naming Styles
		''' <summary>
		''' Screen configuration given to the constructor. Every handler reads controls, the data
		''' binder, the spawn parameters and screen flags through it, so this class holds no copies
		''' of filter values.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#Enable Warning IDE1006 ' Naming Styles

		''' <summary>
		''' Set only by RefreshState from GetState; other code reads it through CurrentState, so it
		''' reflects the caches as they were at the last RefreshState call.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(config As Configuration)

			_cfg = config
		End Sub

#Region "Screen Events"
		''' <summary>
		''' Switching tabs re-runs the configuration's Refresh, which gives the newly shown tab a
		''' chance to load its grid through its RefreshGrids handler.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub
#End Region

#Region "Export Button Handlers"

		''' <summary>
		''' Exports the summary tab using the filter panel's current values, not the rows on screen,
		''' so the export can differ from the grid if the filters changed after the last Filter
		''' click.
		''' </summary>
		Public Sub ExportProject_DIHKPIPerformanceSummaryButton_Click _
		   (
			sender As Object,
			e As EventArgs
		   )

			With _cfg.Fields

				Try

					' The seven filter values are passed by position in the order the report
					' constructor expects; the two other export handlers pass the same list, so a
					' filter added here must be added to all three.
					Dim rh = _
					   New ReportHelper _
						  (
						   New TELRAREL.Common.Reports.Project_DIHKPIPerformanceSummary.Excel.Report _
						   (
							.DateFromFilterDatePicker.Value,
							.DateToFilterDatePicker.Value,
							.ProjectComplexityIDFilterComboBox.SelectedValue,
							.OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
							.OfficeIDFilterComboBox.SelectedValue,
							.WorkflowTypeIDFilterComboBox.SelectedValue,
							.HasNoParentProjectFilterCheckBox.IsChecked.Value
						   )
						  )

					' OpenAsExcel returns False on failure rather than throwing, so its
					' ErrorMessage has to be shown here or the user gets no feedback.
					If Not rh.OpenAsExcel Then
						MessageBoxHelper.ShowOK(rh.ErrorMessage)
					End If

				Catch ex As CacheItemException

					' A CacheItemException carries its own user-facing text, so it is logged and
					' that text is shown instead of the generic message below.
					MainForm.LogCustomMethodException(ex)

					MessageBoxHelper.ShowOK(ex.UserErrorMessage)

				Catch ex As Exception

					MainForm.LogCustomMethodException(ex)

					' Builds, for example, "An error occurred while exporting the report:", then
					' two line breaks, then the exception text; the export stays non-fatal and the
					' screen is not closed.
					MessageBoxHelper.ShowOK _
					   (
						String.Format _
						   (
							"{0} exporting the report:{1}{2}{3}",
							"An error occurred while",
							vbNewLine,
							vbNewLine,
							ex.Message
						   )
					   )
				End Try

			End With
		End Sub

		''' <summary>
		''' Same flow as the summary export, but for the by-complexity report; it also reads the
		''' panel filters and not the tab-level status filter.
		''' </summary>
		Public Sub _
		   ExportProject_DIHKPIPerformanceByComplexitySummaryButton_Click _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			With _cfg.Fields

				Try

					Dim rh =
						New ReportHelper _
						   (
							New TELRAREL.Common.Reports.Project_DIHKPIPerformanceByComplexitySummary.Excel.Report _
							(
							 .DateFromFilterDatePicker.Value,
							 .DateToFilterDatePicker.Value,
							 .ProjectComplexityIDFilterComboBox.SelectedValue,
							 .OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
							 .OfficeIDFilterComboBox.SelectedValue,
							 .WorkflowTypeIDFilterComboBox.SelectedValue,
							 .HasNoParentProjectFilterCheckBox.IsChecked.Value
							)
						   )

					If Not rh.OpenAsExcel Then
						MessageBoxHelper.ShowOK(rh.ErrorMessage)
					End If

				Catch ex As CacheItemException

					MainForm.LogCustomMethodException(ex)

					MessageBoxHelper.ShowOK(ex.UserErrorMessage)

				Catch ex As Exception

					MainForm.LogCustomMethodException(ex)

					MessageBoxHelper.ShowOK _
					   (
						String.Format _
						   (
							"{0} exporting the report:{1}{2}{3}",
							"An error occurred while",
							vbNewLine,
							vbNewLine,
							ex.Message
						   )
					   )
				End Try

			End With
		End Sub
		''' <summary>
		''' Same flow again for the per-project report, with the same seven panel filters in the
		''' same order.
		''' </summary>
		Public Sub _
		   ExportProject_DIHKPIPerformanceButton_Click _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			With _cfg.Fields

				Try

					Dim rh =
						New ReportHelper _
						   (
							New TELRAREL.Common.Reports.Project_DIHKPIPerformance.Excel.Report _
							(
							 .DateFromFilterDatePicker.Value,
							 .DateToFilterDatePicker.Value,
							 .ProjectComplexityIDFilterComboBox.SelectedValue,
							 .OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
							 .OfficeIDFilterComboBox.SelectedValue,
							 .WorkflowTypeIDFilterComboBox.SelectedValue,
							 .HasNoParentProjectFilterCheckBox.IsChecked.Value
							)
						   )

					If Not rh.OpenAsExcel Then
						MessageBoxHelper.ShowOK(rh.ErrorMessage)
					End If

				Catch ex As CacheItemException

					MainForm.LogCustomMethodException(ex)

					MessageBoxHelper.ShowOK(ex.UserErrorMessage)

				Catch ex As Exception

					MainForm.LogCustomMethodException(ex)

					MessageBoxHelper.ShowOK _
					   (
						String.Format _
						   (
							"{0} exporting the report:{1}{2}{3}",
							"An error occurred while",
							vbNewLine,
							vbNewLine,
							ex.Message
						   )
					   )
				End Try

			End With
		End Sub

#End Region

#Region "Common Methods for KeyDown Event Handlers and Button Click Events"
		'Uses the common functionality between the KeyDown
		'Handler and the PerformClick to process a data grid 
		'Toolbar button Click

		''' <summary>
		''' Handles the keydown events for the screen
		''' Permission check will be required
		''' </summary>
		''' <param name="e"></param>
		Public Sub KeyDown(e As KeyEventArgs)

			Try

				With _cfg
					' F11 and Alt+C are consumed here with no action, so those keys do nothing on
					' this screen.
					If e.KeyCode = Keys.F11 Then Exit Sub

					If e.KeyCode = Keys.C And e.Alt = True Then
						Exit Sub
					End If

					' F4 highlights whichever of the expand or collapse buttons applies: a
					' zero-width expanded filter column means the panel is collapsed, so the
					' expand button is the one to use.
					If e.KeyCode = Keys.F4 Then
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel _
														  (RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If
						Exit Sub
					End If

					' Alt+F acts only if the Filter button is currently Enabled, so a shortcut
					' cannot run a filter while the button is disabled, for example while filters
					' are invalid.
					If e.KeyCode = Keys.F And e.Alt Then
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType =
					 WFSEC.PermissionType.Enabled Then

							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
						Exit Sub
					End If

					' Alt+L clears the filters under the same rule, only when the Clear button is
					' Enabled.
					If e.KeyCode = Keys.L And e.Alt Then
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType =
					 WFSEC.PermissionType.Enabled Then

							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
						Exit Sub
					End If

				End With

			Catch ex As ScreenDataException

				' A ScreenDataException carries its message, parameter text and user message, and
				' all of them are handed on; any other exception passes only itself.
				_cfg.SetAbortAndClose _
					(
						ex,
						ex.Message,
						ex.ParameterText,
						ex.UserErrorMessage
					)
			Catch ex As Exception

				_cfg.SetAbortAndClose(ex, Nothing)
			Finally

				' Runs whether or not an exception occurred, so an abort flag set by either catch,
				' or one already set before this call, is escalated to a critical screen error.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

#End Region

#Region "RefreshGrids"

		''' <summary>
		''' Loads the summary grid. Unlike the other two tabs, it has no tab-level filter and does
		''' not check the in-progress or tally guards.
		''' </summary>
		Public Sub _
		   RefreshGrids_Project_DIHKPIPerformanceSummaryTab _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			' The grid is initialised only on first use; later calls reuse it.
			If Not _cfg.Fields.Project_DIHKPIPerformanceSummaryGrid.IsInitialised Then
				_cfg.Fields.Project_DIHKPIPerformanceSummaryGrid.Initialise()
			End If

			' Reloads when the screen has not finished initialising, when the grid is marked
			' dirty, or when its cached data is not valid. Filter changes clear the cache, so the
			' next visit reloads.
			If Not _cfg.IsInitialised _
			       OrElse _cfg.Fields.Project_DIHKPIPerformanceSummaryGrid.IsDirty OrElse
			       Not Project_DIHKPIPerformanceSummaryGrid_DATA.IsValid Then

				_cfg.DataBinder.Refresh_Project_DIHKPIPerformanceSummaryGrid()

				' The grid is enabled only after a successful refresh call; if the refresh throws,
				' this line is skipped.
				_cfg.Fields.Project_DIHKPIPerformanceSummaryGrid.ControlPermissions.DependencyPermissionType =
						RalnoRo.WinForms.Security.PermissionType.Enabled

			End If
		End Sub

		Public Sub _
		   RefreshGrids_Project_DIHKPIPerformanceByComplexitySummaryTab _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			' Does nothing while a screen-wide tab filter refresh is running or while any tab
			' filter event is still counted, so a tab-filter change does not trigger a reload
			' partway through.
			If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then

				' Loads the grid only when this tab's filters are valid.
				If _cfg.DataBinder.Project_DIHKPIPerformanceByComplexitySummaryTabFilters_IsValid Then

					If Not _cfg.Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.IsInitialised Then
						_cfg.Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.Initialise()
					End If

					If Not _cfg.IsInitialised _
						   OrElse _cfg.Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.IsDirty OrElse
						   Not Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.IsValid Then

						_cfg.DataBinder.Refresh_Project_DIHKPIPerformanceByComplexitySummaryGrid()

						_cfg.Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.ControlPermissions.DependencyPermissionType =
								RalnoRo.WinForms.Security.PermissionType.Enabled

					End If

				Else

					' When the tab filters are invalid, old rows are cleared and the grid is
					' disabled, so stale data from an earlier filter is never left on show.
					_cfg.Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.Clear()

					_cfg.fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.ControlPermissions.DependencyPermissionType =
					  RalnoRo.WinForms.Security.PermissionType.Disabled
				End If

			End If
		End Sub

		Public Sub _
		   RefreshGrids_Project_DIHKPIPerformanceTab _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			' Same guards and flow as the by-complexity tab, applied to the per-project grid and
			' its own tab filters.
			If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then

				If _cfg.DataBinder.Project_DIHKPIPerformanceTabFilters_IsValid Then

					If Not _cfg.Fields.Project_DIHKPIPerformanceGrid.IsInitialised Then
						_cfg.Fields.Project_DIHKPIPerformanceGrid.Initialise()
					End If

					If Not _cfg.IsInitialised _
						   OrElse _cfg.Fields.Project_DIHKPIPerformanceGrid.IsDirty OrElse
						   Not Project_DIHKPIPerformanceGrid_DATA.IsValid Then

						_cfg.DataBinder.Refresh_Project_DIHKPIPerformanceGrid()

						_cfg.Fields.Project_DIHKPIPerformanceGrid.ControlPermissions.DependencyPermissionType =
							RalnoRo.WinForms.Security.PermissionType.Enabled

					End If

				Else

					' Clears and disables the per-project grid when its tab filters are invalid,
					' as the by-complexity tab does.
					_cfg.Fields.Project_DIHKPIPerformanceGrid.Clear()

					_cfg.fields.Project_DIHKPIPerformanceGrid.ControlPermissions.DependencyPermissionType =
					  RalnoRo.WinForms.Security.PermissionType.Disabled
				End If

			End If
		End Sub


#End Region

#Region "Grid Button Click"

		''' <summary>
		''' Dispatches grid button clicks by the button's name string; a name that matches no Case
		''' is ignored.
		''' </summary>
		Public Sub _
		   Project_DIHKPIPerformanceSummaryGrid_ButtonClick _
			  (
			   sender As Object,
			   buttonName As String,
			   row As GridRow
			  )
			Dim screenFields = _cfg.Fields

			Select Case buttonName

				Case "PROJECT_DIHKPIPERFORMANCESUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON"

					' Rows with no status value are ignored, so the drill-down never opens a
					' screen without the key it filters on.
					If row.Value(Fields.Project_DIHKPIPerformanceSummaryGrid_Columns.InHouseKPIReportStatusID) IsNot Nothing Then
						' Opens a new instance of this same screen on the by-complexity tab. The
						' panel filters are copied as they are, and the clicked row's status ID
						' becomes that tab's status filter.
						App.MainForm.OpenScreen _
							(
							 GetType(Details.Configuration),
							 New SpawnParameters _
							 With _
								{
								 .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value,
								 .DateTo = _cfg.Fields.DateToFilterDatePicker.Value,
								 .HasNoParentProject = _cfg.Fields.HasNoParentProjectFilterCheckBox.IsChecked,
								 .IsProject_DIHKPIPerformanceByComplexitySummaryTab = True,
								 .OfficeID = _cfg.Fields.OfficeIDFilterComboBox.SelectedValue,
								 .OfficeID_ServiceLineID = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
								 .Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID = row.Value(Fields.Project_DIHKPIPerformanceSummaryGrid_Columns.InHouseKPIReportStatusID),
								 .ProjectComplexityID = _cfg.Fields.ProjectComplexityIDFilterComboBox.SelectedValue,
								 .WorkflowTypeID = _cfg.Fields.WorkflowTypeIDFilterComboBox.SelectedValue
								}
						)
					End If

			End Select
		End Sub
		Public Sub _
		   Project_DIHKPIPerformanceByComplexitySummaryGrid_ButtonClick _
			  (
			   sender As Object,
			   buttonName As String,
			   row As GridRow
			  )
			Dim screenFields = _cfg.Fields

			Select Case buttonName

				Case "PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON"

					' Only rows with a complexity value drill down; a row with no complexity does
					' nothing.
					If row.Value(Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectComplexityID) IsNot Nothing Then
						' Opens this screen on the per-project tab. The row's complexity replaces
						' the panel's complexity filter, and the row's status ID becomes the
						' per-project status filter.
						App.MainForm.OpenScreen _
							(
							 GetType(Details.Configuration),
							 New SpawnParameters _
							 With _
								{
								 .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value,
								 .DateTo = _cfg.Fields.DateToFilterDatePicker.Value,
								 .HasNoParentProject = _cfg.Fields.HasNoParentProjectFilterCheckBox.IsChecked,
								 .IsProject_DIHKPIPerformanceTab = True,
								 .OfficeID = _cfg.Fields.OfficeIDFilterComboBox.SelectedValue,
								 .OfficeID_ServiceLineID = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
								 .Project_DIHKPIPerformance_InHouseKPIReportStatusID = row.Value(Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.InHouseKPIReportStatusID),
								 .ProjectComplexityID = row.Value(Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectComplexityID),
								 .WorkflowTypeID = _cfg.Fields.WorkflowTypeIDFilterComboBox.SelectedValue
								}
						)
					End If
			End Select
		End Sub


		Public Sub _
		   Project_DIHKPIPerformanceGrid_ButtonClick _
			  (
			   sender As Object,
			   buttonName As String,
			   row As GridRow
			  )

			Dim screenFields = _cfg.Fields
			Select Case buttonName

				Case "PROJECT_DIHKPIPERFORMANCEGRID_EDITPROJECTBUTTON"

					' Opens the project details screen for the clicked row; rows with no ProjectID
					' are skipped.
					If row.Value(Fields.Project_DIHKPIPerformanceGrid_Columns.ProjectID) IsNot Nothing Then
						App.MainForm.OpenScreen _
							(
								GetType(Project.Details.Configuration),
								New Project.Details.SpawnParameters _
							 With _
								{
									.ProjectID = row.Value(Fields.Project_DIHKPIPerformanceGrid_Columns.ProjectID)
								}
							)
					End If
			End Select
		End Sub

#End Region

#Region "Grid Row Double Click"

		''' <summary>
		''' A double-click acts as a click on the view button when that button is Enabled, or when
		''' it has FullControl and is neither a data action nor modal; otherwise nothing happens.
		''' </summary>
		Friend Sub Project_DIHKPIPerformanceSummaryGrid_RowDoubleClick(sender As Object, row As GridRow)
			Dim field = _cfg.Fields
			If _
			   Fields.Project_DIHKPIPerformanceSummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton.
				  ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
			   (Fields.Project_DIHKPIPerformanceSummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton.
				  ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl AndAlso
				Not Fields.Project_DIHKPIPerformanceSummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton.IsDataAction AndAlso
				Not Fields.Project_DIHKPIPerformanceSummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton.ControlPermissions.
				   IsModal) Then

				' Passes the button's exact name so the Select Case in the click handler matches
				' it. The name here must stay identical to the Case string.
				Project_DIHKPIPerformanceSummaryGrid_ButtonClick _
				   (sender, "PROJECT_DIHKPIPERFORMANCESUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON", row)
			End If
		End Sub
		Friend Sub Project_DIHKPIPerformanceByComplexitySummaryGrid_RowDoubleClick(sender As Object, row As GridRow)
			Dim field = _cfg.Fields
			If _
			   Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton.
				  ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
			   (Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton.
				  ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl AndAlso
				Not Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton.IsDataAction AndAlso
				Not Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ViewProject_DIHKPIPerformanceButton.ControlPermissions.
				   IsModal) Then

				' Same rule as the summary grid, sending the by-complexity view button's name.
				Project_DIHKPIPerformanceByComplexitySummaryGrid_ButtonClick(sender, "PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON", row)
			End If
		End Sub

		Friend Sub Project_DIHKPIPerformanceGrid_RowDoubleClick(sender As Object, row As GridRow)
			Dim field = _cfg.Fields
			If _
			   Fields.Project_DIHKPIPerformanceGrid_Columns.EditProjectButton.
				  ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
			   (Fields.Project_DIHKPIPerformanceGrid_Columns.EditProjectButton.
				  ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl AndAlso
				Not Fields.Project_DIHKPIPerformanceGrid_Columns.EditProjectButton.IsDataAction AndAlso
				Not Fields.Project_DIHKPIPerformanceGrid_Columns.EditProjectButton.ControlPermissions.
				   IsModal) Then

				' Same rule for the edit button on the per-project grid.
				Project_DIHKPIPerformanceGrid_ButtonClick _
				   (sender, "PROJECT_DIHKPIPERFORMANCEGRID_EDITPROJECTBUTTON", row)
			End If
		End Sub


#End Region

#Region "Filter Panel Event Handlers"

		''' <summary>
		''' Checks the date range, then forces all three grids to reload; no data is fetched when
		''' the range is invalid.
		''' </summary>
		Public Sub FilterButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Dim errorMessages = New List(Of String)

				' The values are nullable dates, so an empty date makes this comparison Nothing,
				' which If treats as False; only two filled dates with From after To give the
				' error.
				If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
					errorMessages.Add("'Project Completed Date From' cannot be after 'Project Completed Date To'")
				End If

				If errorMessages.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
				Else
					' All three caches are cleared so every tab reloads with the new filters, not
					' only the visible one.
					Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing
					_cfg.IsFilterButtonClicked = True
					_cfg.Refresh()
				End If

			End With

		End Sub

		''' <summary>
		''' Resets every filter, including both tab-level status filters, to its default and
		''' refreshes the screen with empty caches.
		''' </summary>
		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields
				Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
				Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
				Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing

				' New spawn parameters drop any values passed in by a drill-down, so they cannot
				' be applied again on the next refresh.
				_cfg.SpawnParameters = New SpawnParameters
				.DateFromFilterDatePicker.Value = Nothing
				.DateToFilterDatePicker.Value = Nothing
				.ProjectComplexityIDFilterComboBox.SelectedValue = Nothing
				.OfficeID_ServiceLineIDFilterComboBox.SelectedValue = Nothing
				.OfficeIDFilterComboBox.SelectedValue = Nothing
				.WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
				' The no-parent-project box goes back to checked rather than empty, which is the
				' value Clear treats as the default.
				.HasNoParentProjectFilterCheckBox.IsChecked = True
				.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.SelectedValue = Nothing
				.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.SelectedValue = Nothing
				' The flag is lowered again, unlike the Filter button, so the refresh does not act
				' as if Filter had been pressed.
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Collapses the filter panel, then moves focus into the content area so keyboard focus
		''' does not stay on a hidden control.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

			App.MainForm.CollapseFilterPanel _
			  (_cfg.IsContentShowing)

			' Needs the content panel to be a TableLayoutPanel with at least one child control;
			' otherwise the cast or the Controls(0) lookup throws.
			_cfg.SelectNextControl _
			  (
			   DirectCast _
				  (
				   DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).
					  Controls(0), Control
				  ),
			   True
			  )
		End Sub

		''' <summary>
		''' Expands the filter panel and puts focus on the first filter.
		''' </summary>
		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)


			App.MainForm.ExpandFilterPanel _
			  (_cfg.IsContentShowing)

			_cfg.SelectFirstFilter()
		End Sub

		''' <summary>
		''' Every filter-change handler below follows this pattern: set the Filter button from
		''' filter validity, clear all grid caches, hide results once the screen is initialised,
		''' then recompute button state.
		''' </summary>
		Public Sub DateFromFilterDatePicker_ValueChanged _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			Try

				With _cfg.Fields

					' Sets ModalPermissionType, which is separate from the StatePermissionType
					' that RefreshState controls, so the two decisions do not overwrite each
					' other.
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					' The grids now hold results for the old filters, so their caches are cleared
					' and GetState reports them as empty.
					Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing

					' During screen setup, values being loaded into the controls do not hide
					' content or reset the Filter flag; after setup, any change hides the results
					' until Filter is pressed again.
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					' Runs after the caches are cleared so the export buttons follow the
					' empty-cache state.
					RefreshState()
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Same steps as the From date handler, for the To date.
		''' </summary>
		Public Sub DateToFilterDatePicker_ValueChanged _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Same steps for the complexity filter.
		''' </summary>
		Public Sub ProjectComplexityIDFilterComboBox_SelectedValueChanged _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Also rebuilds the office list for the newly chosen service line before the usual
		''' filter-change steps.
		''' </summary>
		Public Sub OfficeID_ServiceLineIDFilterComboBox_SelectedValueChanged _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					' The old office choice is cleared first because it may not be in the new
					' list.
					.OfficeIDFilterComboBox.SelectedValue = Nothing

					' The service line value is passed as is, so an empty service line is handed
					' to the list lookup unchanged.
					FILTER_PANEL_DATA.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(.OfficeID_ServiceLineIDFilterComboBox.SelectedValue)

					' A failed lookup becomes a ScreenDataException built from the cache item; the
					' catch below turns it into an abort and close.
					If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM)

					' The office combo box is reloaded with events suppressed, and suppression is
					' lifted straight after Initialize.
					WFSV.IsSuppressEvents = True

					.OfficeIDFilterComboBox.Initialize _
						(
							FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data,
							TELRAREL.Common.DAL.Silos.Office_SimpleList.Fields.OFFICEID,
							TELRAREL.Common.DAL.Silos.Office_SimpleList.Fields.OFFICENAME
						)

					WFSV.IsSuppressEvents = False

					' The office filter is enabled once its list has been loaded for the service
					' line.
					.OfficeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

					Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Same steps as the other filter handlers, for the office filter.
		''' </summary>
		Public Sub OfficeIDFilterComboBox_SelectedValueChanged(
			  sender As Object,
			  e As EventArgs
			 )

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub
		''' <summary>
		''' Same steps for the workflow type filter.
		''' </summary>
		Public Sub WorkflowTypeIDFilterComboBox_SelectedValueChanged(
			  sender As Object,
			  e As EventArgs
			 )

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Same steps for the no-parent-project checkbox.
		''' </summary>
		Public Sub HasNoParentProjectFilterCheckBox_ToggleStateChanged _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					RefreshState()
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub


#End Region

#Region "Tab Level Filter Dropdown Events"

		''' <summary>
		''' A tab-level filter change clears only this tab's grid cache and reloads only this tab;
		''' the panel filters, the other tabs and content visibility are left alone.
		''' </summary>
		Public Sub Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox_SelectedValueChanged _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			Try

				With _cfg.Fields

					' The tally is raised while the cache is cleared and lowered before the
					' refresh call, so at that call it is back to its earlier count and the
					' HasEvents guard does not block this refresh.
					_cfg.TabFilterEventTally.Increment()
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
					_cfg.TabFilterEventTally.Decrement()
					_cfg.BusinessLogic.RefreshGrids_Project_DIHKPIPerformanceByComplexitySummaryTab(sender, e)
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Same as the by-complexity status filter, for the per-project tab's status filter and
		''' grid.
		''' </summary>
		Public Sub Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox_SelectedValueChanged _
			  (
			   sender As Object,
			   e As EventArgs
			  )

			Try

				With _cfg.Fields

					_cfg.TabFilterEventTally.Increment()
					Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing
					_cfg.TabFilterEventTally.Decrement()
					_cfg.BusinessLogic.RefreshGrids_Project_DIHKPIPerformanceTab(sender, e)
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

#End Region

#Region "Date validation"

		''' <summary>
		''' On leaving the From date, a value outside the picker's Min/Max range is reported and
		''' cleared; the message shows the limit as day, short month name and four-digit year.
		''' </summary>
		Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .DateFromFilterDatePicker.Value.HasValue AndAlso
				  (.DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue) Then
					MessageBoxHelper.ShowOK(String.Format("'Project Completed Date From' cannot be before {0:dd MMM yyyy}", .DateFromFilterDatePicker.MinValue))
					.DateFromFilterDatePicker.Value = Nothing
				End If

				' If the minimum check already cleared the value, HasValue is False here, so the
				' user sees at most one message.
				If .DateFromFilterDatePicker.Value.HasValue AndAlso
				  (.DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue) Then
					MessageBoxHelper.ShowOK(String.Format("'Project Completed Date From' cannot be after {0:dd MMM yyyy}", .DateFromFilterDatePicker.MaxValue))
					.DateFromFilterDatePicker.Value = Nothing
				End If
			End With
		End Sub

		''' <summary>
		''' Same checks and messages for the To date against its own limits.
		''' </summary>
		Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .DateToFilterDatePicker.Value.HasValue AndAlso
				  (.DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue) Then
					MessageBoxHelper.ShowOK(String.Format("'Project Completed Date To' cannot be before {0:dd MMM yyyy}", .DateToFilterDatePicker.MinValue))
					.DateToFilterDatePicker.Value = Nothing
				End If

				If .DateToFilterDatePicker.Value.HasValue AndAlso
				  (.DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue) Then
					MessageBoxHelper.ShowOK(String.Format("'Project Completed Date To' cannot be after {0:dd MMM yyyy}", .DateToFilterDatePicker.MaxValue))
					.DateToFilterDatePicker.Value = Nothing
				End If
			End With
		End Sub


#End Region

#Region "State"


		''' <summary>
		''' Builds a State from one flag: True only when all three grid caches are Nothing.
		''' </summary>
		Protected Function GetState() As State
			Dim screenFields = _cfg.Fields
			Return _
				New State _
					(
					 Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem Is Nothing AndAlso
					Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem Is Nothing AndAlso
					Project_DIHKPIPerformanceGrid_DATA.CacheItem Is Nothing
				   )
		End Function

		''' <summary>
		''' Recomputes the three tabs' and three export buttons' permissions from the current State.
		''' The filter-change handlers call it after clearing caches.
		''' </summary>
		Public Sub RefreshState()

			Try

				' Skipped while a tab filter refresh is running; the code that began that refresh
				' is left to update state afterwards.
				If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

				With _cfg.Fields

					'Reset 'base' permissions for those controls whose state can change
					'throughout the code based on data conditions. 
					'Permissions of significant note are those against:

					'*	Buttons whose function relies on a primary key field (i.e. if null, disable)
					'*	Buttons that perform actions against data in a grid (i.e. if no grid data, disable)
					'*	Filter Button (i.e. if data in initial state, disable)


					_currentState = GetState()

					'Reset tabs
					.Project_DIHKPIPerformanceSummaryTab.ControlPermissions.ResetState()
					' Each tab and export button is reset before state is checked, so a button
					' disabled by an earlier call becomes enabled again once the grids hold data.
					.Project_DIHKPIPerformanceByComplexitySummaryTab.ControlPermissions.ResetState()
					.Project_DIHKPIPerformanceTab.ControlPermissions.ResetState()

					'Reset buttons
					.ExportProject_DIHKPIPerformanceSummaryButton.ControlPermissions.ResetState()
					.ExportProject_DIHKPIPerformanceByComplexitySummaryButton.ControlPermissions.ResetState()
					.ExportProject_DIHKPIPerformanceButton.ControlPermissions.ResetState()


					'State State state state state state state state

					If _currentState.HasInvalidGrid Then
						' Each export button is disabled from the same HasInvalidGrid check, so
						' the three exports are always enabled or disabled together.
						.ExportProject_DIHKPIPerformanceSummaryButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					If _currentState.HasInvalidGrid Then
						.ExportProject_DIHKPIPerformanceByComplexitySummaryButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					If _currentState.HasInvalidGrid Then
						.ExportProject_DIHKPIPerformanceButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					'State State state state state state state state

					.ExportProject_DIHKPIPerformanceSummaryButton.ControlPermissions.ApplyPermissionType()
					' Permissions are applied only after every reset and state rule is set, so the
					' controls change once per call and not at each step.
					.ExportProject_DIHKPIPerformanceByComplexitySummaryButton.ControlPermissions.ApplyPermissionType()
					.ExportProject_DIHKPIPerformanceButton.ControlPermissions.ApplyPermissionType()
					.Project_DIHKPIPerformanceSummaryTab.ControlPermissions.ApplyPermissionType()
					.Project_DIHKPIPerformanceByComplexitySummaryTab.ControlPermissions.ApplyPermissionType()
					.Project_DIHKPIPerformanceTab.ControlPermissions.ApplyPermissionType()
				End With

			Catch ex As ScreenDataException

				' Failures here are handled like those in the filter handlers, so a state error
				' aborts and closes the screen.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing)

			Finally
				' Any abort flag set during the state refresh is escalated here as a critical
				' screen error.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

#End Region
	End Class
End Namespace
