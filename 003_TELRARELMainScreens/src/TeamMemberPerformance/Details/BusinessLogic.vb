' Handles the events of a team-member performance details screen: filter edits, the Filter and
' Clear buttons, keyboard shortcuts, lazy per-tab grid loading, a drill-down that opens another
' instance of the screen, an Excel export, and a small permission state machine. The seven grid
' cache slots (the `*_DATA.CacheItem` fields) are the shared state. Any filter change or button
' press clears them, and the `RefreshGrids_*` methods reload a grid whose slot fails `IsValid`.
' `GetState` also reads the slots to decide which controls `RefreshState` restricts.
' `TabFilterEventTally` and `IsScreenTabFilterRefreshInProgress` stop grid reloads while a filter
' handler or a screen refresh is still part-way through. Most handlers send exceptions to
' `SetAbortAndClose` and call `ScreenCriticalError` in their `Finally` block when the abort flag
' is set.
Namespace TeamMemberPerformance.Details
  Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration supplied at construction; every method reaches the fields, the data
    ''' binder and the screen flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced only by RefreshState, so it stays Nothing until the first RefreshState call that
    ''' gets past the refresh-in-progress guard.
    ''' </summary>
    Private _currentState As State

#Region "STATE ACCESSORS"

    ''' <summary>
    ''' Returns the State computed by the last RefreshState; callers must allow for Nothing before
    ''' that first call.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Only stores the configuration; nothing is loaded and no state is computed here.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Asks the configuration to refresh without clearing any cache slot, so it causes no forced
    ''' reload, unlike FilterButton_Click.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

#Region "BUTTONS"

    ''' <summary>
    ''' Builds an Excel breakdown report from the current filters and opens it. Failures are logged
    ''' and shown in a message box but do not go through SetAbortAndClose, so a failed export leaves
    ''' the screen open.
    ''' </summary>
    Public Sub ProjectQuality_Report_ExportProjectQuality_BreakdownButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields
        Try

          ' The title uses the selected team member's text and both dates in dd MMM yyyy form. If
          ' a date picker is empty, interpolating the Nothing nullable date gives an empty string,
          ' so the title keeps the brackets with a gap. The same date values, the team member and
          ' the report tab's role filter are passed as the report parameters.
          Dim _report As New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.ProjectQuality_Breakdown.Excel.Report(
                             $"QA Breakdown - {.TeamMemberUIDFilterComboBox.SelectedText} ({ .DateFromFilterDatePicker.Value:dd MMM yyyy} - {.DateToFilterDatePicker.Value:dd MMM yyyy})",
                             .TeamMemberUIDFilterComboBox.SelectedValue,
                             .DateFromFilterDatePicker.Value,
                             .DateToFilterDatePicker.Value,
                             .ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue))

          ' A false result means the helper has its own error text to show; only thrown errors
          ' reach the Catch blocks.
          If Not _report.OpenAsExcel(Nothing, Nothing) Then
            MessageBoxHelper.ShowOK(_report.ErrorMessage)
          End If
        Catch cacheEx As Common.Structures.CacheItemException
          ' CacheItemException is caught before the general Exception so its user-facing message
          ' is shown instead of the raw exception text; both branches log under this method's
          ' name.
          MainForm.LogCustomMethodException(cacheEx, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TeamMemberPerformance\TeamMemberPerformance.Details\BusinessLogic.vb", "ProjectQuality_Report_ExportProjectQuality_BreakdownButton_Click")
          MessageBoxHelper.ShowOK(cacheEx.UserErrorMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TeamMemberPerformance\TeamMemberPerformance.Details\BusinessLogic.vb", "ProjectQuality_Report_ExportProjectQuality_BreakdownButton_Click")
          ' Any other failure shows the exception message after a fixed lead-in line and a blank
          ' line.
          MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbNewLine}{vbNewLine}{ex.Message}")
        End Try
      End With
    End Sub

#End Region

#Region "DEFAULT KEY HANDLER"

    ''' <summary>
    ''' Screen-level shortcut handler: F4 points to the filter panel toggle, Alt+F runs the filter
    ''' and Alt+L clears it. Any key not matched falls through without effect.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg

          'ensure we don't override the Ribbon shortcuts:     F11 = BusinessCard | Alt+C = CloseScreen
          If e.KeyCode = Keys.F11 Then Exit Sub
          ' Returning early leaves these combinations untouched by this screen.
          If e.Alt = True And e.KeyCode = Keys.C Then Exit Sub

          'expand/collapse the filter panel
          If e.KeyCode = Keys.F4 Then
            ' A zero-width expanded-filter column means the panel is collapsed, so F4 highlights
            ' the Expand button; at any other width it highlights Collapse.
            If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          ' The shortcut runs only when the Filter button's current permission is Granted, so
          ' Alt+F cannot filter when the button itself is unavailable. Focus moves to the button
          ' first, and the handler is called with Nothing arguments because it does not read them.
          If e.Alt = True And e.KeyCode = Keys.F = True Then 'Filter button
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Granted Then
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          ' Same permission gate as Alt+F, here for the Clear button and ClearFilterButton_Click.
          If e.Alt = True And e.KeyCode = Keys.L = True Then 'Clear Filter button Alt+L
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Granted Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

        End With
      Catch ex As Common.Structures.ScreenDataException
        ' ScreenDataException carries its own parameter text and user message, which are passed on
        ' to the abort so the user sees the specific message.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          ' Also catches an abort flagged inside a nested call such as FilterButton_Click, because
          ' the flag is read from the shared configuration.
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

#End Region

#Region "GRID METHODS"

    ''' <summary>
    ''' Loads the two grids on the ProjectEfficiency_ByTeamMember tab. Both grids are gated by the
    ''' same tab-filter check, which is evaluated once per grid.
    ''' </summary>
    Public Sub RefreshGrids_ProjectEfficiency_ByTeamMemberTab(sender As Object, e As EventArgs)
      If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
      ' Filter handlers raise the tally while they change dependent controls, so a refresh
      ' requested in the middle of that work is skipped; the outer handler refreshes after it
      ' lowers the tally.
      If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

      ''refresh only if the parameters are valid
      If _cfg.DataBinder.ProjectEfficiency_ByTeamMemberTabFilters_IsValid() Then
        ' Grids are initialised lazily on first use, and only when the tab filters are valid.
        If Not _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.IsInitialised Then
          _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.Initialise()
        End If
        ' Reloads only when the screen is not yet initialised, the grid is dirty, or its cache
        ' slot fails IsValid. Otherwise the grid keeps its data, so returning to the tab after a
        ' load costs no new query.
        If Not _cfg.IsInitialised OrElse
         _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.IsDirty OrElse
         Not ProjectEfficiency_ByTeamMemberGrid_DATA.IsValid() Then

          'populate the grid
          _cfg.DataBinder.Refresh_ProjectEfficiency_ByTeamMemberGrid()
          ' Granting the dependency permission after a load re-enables a grid that an earlier
          ' invalid-filter pass disabled.
          _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Granted
        End If
      Else
        ' With invalid filters the grid is emptied and disabled, so it never shows results for
        ' filters that no longer apply.
        _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.Clear()
        _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
      End If

      ' The TimesheetKPI summary grid sits on the same tab and follows the same rules, gated by
      ' the same tab-filter validity.
      If _cfg.DataBinder.ProjectEfficiency_ByTeamMemberTabFilters_IsValid() Then
        If Not _cfg.Fields.TimesheetKPI_SummaryGrid.IsInitialised Then
          _cfg.Fields.TimesheetKPI_SummaryGrid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse
         _cfg.Fields.TimesheetKPI_SummaryGrid.IsDirty OrElse
         Not TimesheetKPI_SummaryGrid_DATA.IsValid() Then

          'populate the grid
          _cfg.DataBinder.Refresh_TimesheetKPI_SummaryGrid()
          _cfg.Fields.TimesheetKPI_SummaryGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Granted
        End If
      Else
        _cfg.Fields.TimesheetKPI_SummaryGrid.Clear()
        _cfg.Fields.TimesheetKPI_SummaryGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
      End If
    End Sub

    ''' <summary>
    ''' Same guarded pattern for the single ProjectEfficiency grid. The client, project and
    ''' team-role filter handlers call it after clearing that grid's cache slot.
    ''' </summary>
    Public Sub RefreshGrids_ProjectEfficiencyTab(sender As Object, e As EventArgs)
      If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
      If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

      ''refresh only if the parameters are valid
      If _cfg.DataBinder.ProjectEfficiencyTabFilters_IsValid() Then
        If Not _cfg.Fields.ProjectEfficiencyGrid.IsInitialised Then
          _cfg.Fields.ProjectEfficiencyGrid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse
         _cfg.Fields.ProjectEfficiencyGrid.IsDirty OrElse
         Not ProjectEfficiencyGrid_DATA.IsValid() Then

          'populate the grid
          _cfg.DataBinder.Refresh_ProjectEfficiencyGrid()
          _cfg.Fields.ProjectEfficiencyGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Granted
        End If
      Else
        _cfg.Fields.ProjectEfficiencyGrid.Clear()
        _cfg.Fields.ProjectEfficiencyGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
      End If

    End Sub


    ''' <summary>
    ''' Unlike the filtered tabs, this one has no tally or refresh-in-progress guard and no filter
    ''' check. Its grid is never cleared or disabled here; it is only reloaded when one of the three
    ''' triggers holds.
    ''' </summary>
    Public Sub RefreshGrids_Project_DIRKPIPerformanceByTeamMemberSummaryTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.IsInitialised Then
        _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.Initialise()
      End If
      If Not _cfg.IsInitialised OrElse
       _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.IsDirty OrElse
       Not Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.IsValid() Then

        'populate the grid
        _cfg.DataBinder.Refresh_Project_DIRKPIPerformanceByTeamMemberSummaryGrid()
        _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Granted
      End If

    End Sub

    ''' <summary>
    ''' Same unguarded pattern as the DIR KPI tab, applied in turn to the quality grid by team
    ''' member and the quality grid by team-member role.
    ''' </summary>
    Public Sub RefreshGrids_ProjectQuality_ByTeamMemberTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.ProjectQuality_ByTeamMemberGrid.IsInitialised Then
        _cfg.Fields.ProjectQuality_ByTeamMemberGrid.Initialise()
      End If
      If Not _cfg.IsInitialised OrElse
       _cfg.Fields.ProjectQuality_ByTeamMemberGrid.IsDirty OrElse
       Not ProjectQuality_ByTeamMemberGrid_DATA.IsValid() Then

        'populate the grid
        _cfg.DataBinder.Refresh_ProjectQuality_ByTeamMemberGrid()
        _cfg.Fields.ProjectQuality_ByTeamMemberGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Granted
      End If

      If Not _cfg.Fields.ProjectQuality_ByTeamMemberRoleGrid.IsInitialised Then
        _cfg.Fields.ProjectQuality_ByTeamMemberRoleGrid.Initialise()
      End If
      If Not _cfg.IsInitialised OrElse
       _cfg.Fields.ProjectQuality_ByTeamMemberRoleGrid.IsDirty OrElse
       Not ProjectQuality_ByTeamMemberRoleGrid_DATA.IsValid() Then

        'populate the grid
        _cfg.DataBinder.Refresh_ProjectQuality_ByTeamMemberRoleGrid()
        _cfg.Fields.ProjectQuality_ByTeamMemberRoleGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Granted
      End If

    End Sub

    ''' <summary>
    ''' Guarded, filter-checked refresh of the quality report grid. The report tab's team-role
    ''' filter handler calls it after clearing this grid's cache slot.
    ''' </summary>
    Public Sub RefreshGrids_ProjectQuality_ReportTab(sender As Object, e As EventArgs)
      If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
      If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

      ''refresh only if the parameters are valid
      If _cfg.DataBinder.ProjectQuality_ReportTabFilters_IsValid() Then
        If Not _cfg.Fields.ProjectQuality_ReportGrid.IsInitialised Then
          _cfg.Fields.ProjectQuality_ReportGrid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse
         _cfg.Fields.ProjectQuality_ReportGrid.IsDirty OrElse
         Not ProjectQuality_ReportGrid_DATA.IsValid() Then

          'populate the grid
          _cfg.DataBinder.Refresh_ProjectQuality_ReportGrid()
          _cfg.Fields.ProjectQuality_ReportGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Granted
        End If
      Else
        _cfg.Fields.ProjectQuality_ReportGrid.Clear()
        _cfg.Fields.ProjectQuality_ReportGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
      End If

    End Sub

    ''' <summary>
    ''' Handles only the Edit Team Member Performance button; any other button name falls through
    ''' the Select Case with no effect.
    ''' </summary>
    Public Sub ProjectQuality_ByTeamMemberRoleGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case .ProjectQuality_ByTeamMemberRoleGrid_Columns.EditTeamMemberPerformanceButton.Name
            ' A row with no team member value does nothing. The value is used only as a presence
            ' check, because the spawned screen takes its team member from the current filter
            ' combo box, not from the row.
            If row.Value(.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID) IsNot Nothing Then
              ' Opens another instance of this same screen on the quality report tab, carrying
              ' over the current date range and team member, with the clicked row's team role
              ' preset as that tab's role filter.
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration),
                    New SpawnParameters With {
                    .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value,
                    .DateTo = _cfg.Fields.DateToFilterDatePicker.Value,
                    .IsProjectQuality_ReportTab = True,
                    .ProjectQuality_Report_TeamRoleID = row.Value(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamRoleID),
                    .TeamMemberUID = _cfg.Fields.TeamMemberUIDFilterComboBox.SelectedValue
                    })
            End If

        End Select
      End With

    End Sub

    ''' <summary>
    ''' Makes a double-click act like the Edit button, but only when the button itself could be
    ''' used: it must be Granted, or Readonly while being neither a data action nor modal. In every
    ''' other case the double-click is ignored.
    ''' </summary>
    Friend Sub ProjectQuality_ByTeamMemberRoleGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields
        If .ProjectQuality_ByTeamMemberRoleGrid_Columns.EditTeamMemberPerformanceButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Granted OrElse
           (.ProjectQuality_ByTeamMemberRoleGrid_Columns.EditTeamMemberPerformanceButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Readonly AndAlso
           .ProjectQuality_ByTeamMemberRoleGrid_Columns.EditTeamMemberPerformanceButton.IsDataAction = False AndAlso
           .ProjectQuality_ByTeamMemberRoleGrid_Columns.EditTeamMemberPerformanceButton.ControlPermissions.IsModal = False) Then

          ProjectQuality_ByTeamMemberRoleGrid_ButtonClick(sender,
                                                  .ProjectQuality_ByTeamMemberRoleGrid_Columns.EditTeamMemberPerformanceButton.Name,
                                                  row)
        End If
      End With
    End Sub

#End Region

#Region "FILTER COMBO BOXES"

    ''' <summary>
    ''' Checks the date range, then clears all seven cache slots, marks the filter as applied and
    ''' refreshes the screen, so every grid reloads when it is next shown.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields
        Dim errors = New List(Of String)

        ' Both dates must be present for the order check. A From date later than the To date is
        ' rejected, while an empty date on either side passes this check.
        If (.DateFromFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value.HasValue) AndAlso
           (.DateFromFilterDatePicker.Value.Value > .DateToFilterDatePicker.Value.Value) Then
          errors.Add("'Date From' cannot be after 'Date To'")
        End If

        ' On any error the message lists each entry on its own line, and the method returns before
        ' any cache slot or flag changes, so the current results stay shown.
        If errors.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))
          Exit Sub
        End If

        ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
        TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
        ProjectEfficiencyGrid_DATA.CacheItem = Nothing
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

        ' The flag is set before the refresh so the refresh sees the filter as applied; each date
        ' and team-member change handler sets it back to False once the screen is initialised.
        _cfg.IsFilterButtonClicked = True
      End With

      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Restores every filter to its default and refreshes. The default is the current user, the
    ''' system year and no client, project or team role, with the active-team-member filter switched
    ''' on.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields

        ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
        TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
        ProjectEfficiencyGrid_DATA.CacheItem = Nothing
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

        ' Replacing the spawn parameters drops any preset a drill-down passed in, such as a report
        ' tab role, so later refreshes no longer apply it.
        _cfg.SpawnParameters = New SpawnParameters

        .TeamMemberUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID
        ' The null-conditional operator leaves both date pickers empty when no system date is
        ' available, instead of throwing.
        .DateFromFilterDatePicker.Value = RENNONOR.SysDate?.StartOfYear

        .DateToFilterDatePicker.Value = RENNONOR.SysDate?.EndOfYear

        'reset controls to their default values
        .ProjectEfficiency_ByTeamMember_IsTeamMemberActiveFilter = True
        ' The project combo is reset along with its client combo, so no project stays selected
        ' without a client.
        .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue = Nothing
        .ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = Nothing
        ' Returns the screen to the not-yet-filtered mode before the refresh.
        _cfg.IsFilterButtonClicked = False
      End With

      _cfg.Refresh()
    End Sub

#End Region

#Region "FILTER PANEL TOGGLE BUTTONS"

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      ' After collapsing, focus moves into the content panel. The panel found by id must be a
      ' TableLayoutPanel with at least one control, or the cast or the index throws.
      RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      ' After expanding, focus goes to the first filter so the user can type straight away.
      RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub


#End Region

#Region "FILTER CHANGE"

    ''' <summary>
    ''' Team member change: updates the Filter button, clears every cached grid, and on an
    ''' initialised screen hides the results until Filter is pressed again. The two date handlers
    ''' below have the same body, so keep all three in step.
    ''' </summary>
    Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields

          'Enable or Disable the Filter Button based on whether the filters are valid
          If _cfg.DataBinder.Filters_IsValid Then
            ' The modal permission follows validity across all filters, so the Filter button is
            ' enabled only when every filter is valid.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Granted
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If

          'the selected filters have changed, force a data refresh
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ' All seven slots are cleared, not just the affected tab, because the team member and
          ' date range feed every grid.
          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing
          Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
          ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
          ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

          ' During initial load the screen is not yet initialised, so content visibility and the
          ' filter flag are left alone.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          ' After the clear, GetState sees all seven cache slots empty, and RefreshState then
          ' reapplies control permissions for that state.
          RefreshState()

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same body as the team member handler; a date change affects every grid.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          'Enable or Disable the Filter Button based on whether the filters are valid
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Granted
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If

          'the selected filters have changed, force a data refresh
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing
          Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
          ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
          ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same body as the team member and Date From handlers.
    ''' </summary>
    Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields

          'Enable or Disable the Filter Button based on whether the filters are valid
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Granted
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If

          'the selected filters have changed, force a data refresh
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing
          Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
          ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
          ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Client change: resets the project filter, reloads its list for the chosen client, and
    ''' refreshes only the ProjectEfficiency tab.
    ''' </summary>
    Public Sub ProjectEfficiency_ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The tally stays raised while the project combo is reset below. Any refresh that reset
          ' triggers in the project handler therefore exits early, and the single refresh at the
          ' end of this method does the work.
          _cfg.TabFilterEventTally.Increment()

          .ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing

          If .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            ' The project list for the selected client is kept in the tab's filter data, so it
            ' outlives this handler. An unsuccessful result is raised as a ScreenDataException,
            ' which aborts and closes the screen through the Catch block.
            TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM = RENNONOR.DataLayer.Project_SimpleList.Get(Nothing, .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue, False, False)
            If Not TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM, False, False)

            ' Events are suppressed only while the combo is filled, so loading the list does not
            ' fire selection handlers.
            WFSV.IsSuppressEvents = True
            'Fill the filter - ProjectEfficiency 
            .ProjectEfficiency_ProjectIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM.Data,
                                     Common.DAL.Silos.Project_SimpleList.Fields.PROJECTID,
                                     Common.DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
            WFSV.IsSuppressEvents = False
            ' A loaded list makes the project filter usable.
            .ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Granted
          Else
            'Clear the filter - ProjectEfficiency 
            .ProjectEfficiency_ProjectIDFilterComboBox.Clear()
            ' With no client the project combo is empty and read-only, so a project can be chosen
            ' only after a client.
            .ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Readonly
          End If
          ' Only the ProjectEfficiency grid's cache slot is cleared; the other tabs keep their
          ' loaded data.
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing
          ' Lowering the tally before the refresh is required. Refreshing first would hit the
          ' tally guard and skip the reload.
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiencyTab(sender, e)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' The tally rises and falls around the cache clear, so this call alone does not block its own
    ''' refresh. When the client handler raises this event, that handler's outer tally stays up,
    ''' this refresh is skipped, and the client handler reloads the grid once at the end.
    ''' </summary>
    Public Sub ProjectEfficiency_ProjectIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiencyTab(sender, e)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the project handler, for the ProjectEfficiency tab's team-role filter.
    ''' </summary>
    Public Sub ProjectEfficiency_TeamRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiencyTab(sender, e)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Clears only the quality report grid's cache slot and refreshes that tab, so the other grids
    ''' keep their data.
    ''' </summary>
    Public Sub ProjectQuality_Report_TeamRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ProjectQuality_ReportGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()

          _cfg.BusinessLogic.RefreshGrids_ProjectQuality_ReportTab(sender, e)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


#End Region

#Region "FILTER VALIDATION"

    ''' <summary>
    ''' On leaving the Date From picker, a value outside the picker's range is reported and blanked.
    ''' Blanking after the first check makes the second check fail its HasValue test, so at most one
    ''' message is shown.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .DateFromFilterDatePicker.Value.HasValue AndAlso
           .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd MMM yyyy}")
          .DateFromFilterDatePicker.Value = Nothing
        End If

        ' The upper bound uses the picker's MaxValue, shown in the message as dd MMM yyyy.
        If .DateFromFilterDatePicker.Value.HasValue AndAlso
           .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd MMM yyyy}")
          .DateFromFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Same bound checks for the Date To picker against its own MinValue and MaxValue.
    ''' </summary>
    Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .DateToFilterDatePicker.Value.HasValue AndAlso
           .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd MMM yyyy}")
          .DateToFilterDatePicker.Value = Nothing
        End If

        If .DateToFilterDatePicker.Value.HasValue AndAlso
           .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd MMM yyyy}")
          .DateToFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

#End Region

#Region "STATE MACHINE"

    Protected Function GetState() As State
      With _cfg.Fields
        ' The State is built from two flags: whether all seven cache slots are Nothing, and
        ' whether the current user's role ID differs from 3. The array must list the same seven
        ' slots that the filter handlers clear, or the first flag will miss a grid.
        Return New State({
                         ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem,
                         TimesheetKPI_SummaryGrid_DATA.CacheItem,
                         ProjectEfficiencyGrid_DATA.CacheItem,
                         Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem,
                         ProjectQuality_ByTeamMemberGrid_DATA.CacheItem,
                         ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem,
                         ProjectQuality_ReportGrid_DATA.CacheItem
                           }.All(Function(cacheItem) cacheItem Is Nothing),
               (WFSV.CurrentUser.UserRoleID <> 3).Value)
      End With
    End Function

    ''' <summary>
    ''' Recomputes the state and reapplies permissions to the five tabs, the team member filter and
    ''' the export button. It exits without changes while a screen refresh is in progress.
    ''' </summary>
    Public Sub RefreshState()
      Try
        'if a refresh is already in progress, each control will be refreshed once refresh is complete
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

        ' Order matters: controls are first reset to their mode permissions, then given state
        ' restrictions, then told to apply the lowest permission. Skipping the reset would let a
        ' restriction from an earlier state linger after the state changes.
        With _cfg.Fields

          'Refresh the State
          _currentState = GetState()

          'Reset the Group, Page and control permissions to their mode permissions
          .ProjectEfficiency_ByTeamMemberTab.ControlPermissions.ResetState()
          ' The tabs get no state-specific restriction here; resetting and reapplying them
          ' restores their mode permissions after each state change.
          .ProjectEfficiencyTab.ControlPermissions.ResetState()
          .Project_DIRKPIPerformanceByTeamMemberSummaryTab.ControlPermissions.ResetState()
          .ProjectQuality_ByTeamMemberTab.ControlPermissions.ResetState()
          .ProjectQuality_ReportTab.ControlPermissions.ResetState()

          .TeamMemberUIDFilterComboBox.ControlPermissions.ResetState()
          .ProjectQuality_Report_ExportProjectQuality_BreakdownButton.ControlPermissions.ResetState()

          'set the group and page permissions based on the State
          If _currentState.IsNotSystem Then
            ' When the state reports IsNotSystem, the team member filter becomes read-only.
            .TeamMemberUIDFilterComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Readonly
          End If
          If _currentState.HasInvalidGrid Then
            ' When the state reports an invalid grid, the export button is disabled, so a
            ' breakdown cannot be exported in that state.
            .ProjectQuality_Report_ExportProjectQuality_BreakdownButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
          End If

          'Apply the lowest permission
          .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
          ' The apply step runs for every control that was reset, including the ones that got no
          ' state restriction.
          .ProjectQuality_Report_ExportProjectQuality_BreakdownButton.ControlPermissions.ApplyPermissionType()
          .ProjectEfficiency_ByTeamMemberTab.ControlPermissions.ApplyPermissionType()
          .ProjectEfficiencyTab.ControlPermissions.ApplyPermissionType()
          .Project_DIRKPIPerformanceByTeamMemberSummaryTab.ControlPermissions.ApplyPermissionType()
          .ProjectQuality_ByTeamMemberTab.ControlPermissions.ApplyPermissionType()
          .ProjectQuality_ReportTab.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'ensure critical errors are handled
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

  End Class
End Namespace
