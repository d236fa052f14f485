' Handles the user actions of a screen that shows project quality by team member, by team role and
' as a per-project report, each in its own tab with its own grid. Every handler works through the
' shared configuration object, reading filter controls from its Fields and driving its DataBinder,
' Refresh and abort flags. A change to a common filter clears all three grid caches, hides content
' until Filter is clicked, and recomputes state so the Excel export buttons follow whether any
' grid data is cached. Tab-only filters clear just their own grid's cache and reload that tab
' directly. Grid buttons and row double-clicks open a related screen with the current filters
' passed along.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace ProjectQuality_TeamMemberPerformance.Details

''' <summary>
''' Each handler works through the single configuration object given at construction, so they all
''' see the same filter values, grids and flags.
''' </summary>
Public Class BusinessLogic

#Region "Constructor"

  ''' <summary>
  ''' Shared screen context: gives access to the filter and grid controls, the data binder, spawn
  ''' parameters and the abort/refresh flags that every handler here reads or sets.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Public Properties"

  ''' <summary>
  ''' Set only inside RefreshState, through the auto-property's backing field (VB names are
  ''' case-insensitive, so _currentState is that field); it stays Nothing until RefreshState has run
  ''' at least once.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State

#End Region

#Region "Public Subs"

  ''' <summary>
  ''' A tab switch rebuilds the screen through the configuration's Refresh rather than reloading any
  ''' single grid here.
  ''' </summary>
  Friend Sub TabChanged(sender As Object, e As EventArgs)
    _cfg.Refresh
  End Sub

  ''' <summary>
  ''' Builds the by-team-member workbook from the current common filters and opens it in Excel;
  ''' nothing is read from the grid itself.
  ''' </summary>
  Public Sub ExportProjectQuality_ByTeamMemberButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try
        ' The title embeds the date range as two-digit day, abbreviated month and four-digit year;
        ' a date picker whose Value is Nothing leaves that side of the range blank in the title.
        Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.ProjectQuality_ByTeamMember.Excel.Report($"QA By Team Member ({.DateFromFilterDatePicker.Value:dd MMM yyyy} - {.DateToFilterDatePicker.Value:dd MMM yyyy})", .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .TeamMemberUIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue))
        ' OpenAsExcel reports failure through its return value rather than by throwing, so its
        ' ErrorMessage must be shown here or the user sees nothing.
        If Not report.OpenAsExcel(Nothing, Nothing) Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(report.ErrorMessage, False)
        End If
      Catch ex As CacheItemException
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_ByTeamMemberButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_ByTeamMemberButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}", False)
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Same pattern as the team-member export, with one extra argument: the team role filter that
  ''' belongs only to the by-role tab.
  ''' </summary>
  Public Sub ExportProjectQuality_ByTeamRoleButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try
        Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.ProjectQuality_ByTeamMemberRole.Excel.Report($"QA By Team Role ({.DateFromFilterDatePicker.Value:dd MMM yyyy} - {.DateToFilterDatePicker.Value:dd MMM yyyy})", .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .TeamMemberUIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.SelectedValue))
        If Not report.OpenAsExcel(Nothing, Nothing) Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(report.ErrorMessage, False)
        End If
      Catch ex As CacheItemException
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_ByTeamRoleButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_ByTeamRoleButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}", False)
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Same pattern again; the breakdown report takes the report tab's own team role filter, not the
  ''' by-role tab's.
  ''' </summary>
  Public Sub ExportProjectQuality_TeamMemberBreakdownButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try
        Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.ProjectQuality_TeamMemberBreakdown.Excel.Report($"QA Breakdown ({.DateFromFilterDatePicker.Value:dd MMM yyyy} - {.DateToFilterDatePicker.Value:dd MMM yyyy})", .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .TeamMemberUIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue))
        If Not report.OpenAsExcel(Nothing, Nothing) Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(report.ErrorMessage, False)
        End If
      Catch ex As CacheItemException
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_TeamMemberBreakdownButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_TeamMemberBreakdownButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}", False)
      End Try
    End With
  End Sub

#End Region

#Region "Public Functions"

  ''' <summary>
  ''' Keyboard shortcuts for the filter panel. Each recognised key ends the method at once, so at
  ''' most one branch runs per key press.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        ' F11 and Alt+C return before any later branch can act on them.
        If e.KeyCode = Keys.F11 Then
          Exit Sub
        Else If e.Alt And e.KeyCode = Keys.C Then
          Exit Sub
        Else If e.KeyCode = Keys.F4 Then
          ' A zero-width expanded-filter column means the panel is collapsed, so the expand button
          ' is highlighted; otherwise the collapse button is.
          If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub
        Else If e.Alt And e.KeyCode = Keys.F Then
          ' The shortcut runs only when the button's current permission is Enabled, so Alt+F
          ' cannot bypass a disabled Filter button. FilterButton_Click reads neither sender nor e,
          ' so Nothing is passed for both.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        Else If e.Alt And e.KeyCode = Keys.L Then
          ' Same guard as Alt+F, applied to the Clear button before running its handler.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "KeyDown")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "KeyDown")
    Finally
      ' The Finally block runs on success too, so an abort flag that is already set on the
      ' configuration also sends the screen to the critical-error path.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the other two tab refreshes, this one has no tally or in-progress guard and no
  ''' tab-filter validity check.
  ''' </summary>
  Public Sub RefreshGrids_ProjectQuality_ByTeamMemberTab(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' The grid is initialised lazily, only the first time its tab is refreshed.
      If Not .ProjectQuality_ByTeamMemberGrid.IsInitialised Then
        .ProjectQuality_ByTeamMemberGrid.Initialise()
      End If
      ' Data reloads when the screen is still initialising, the grid is marked dirty, or the
      ' cached grid data is not valid; otherwise the grid keeps what it shows.
      If Not _cfg.IsInitialised OrElse .ProjectQuality_ByTeamMemberGrid.IsDirty OrElse Not ProjectQuality_ByTeamMemberGrid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_ProjectQuality_ByTeamMemberGrid()
        .ProjectQuality_ByTeamMemberGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If
    End With
  End Sub

  Public Sub RefreshGrids_ProjectQuality_ByTeamMemberRoleTab(sender As Object, e As EventArgs)
    ' Skips the refresh while a screen-wide tab-filter refresh is running or a tab-filter change
    ' is still counted on the tally, so a cache clear in progress cannot trigger a reload midway.
    If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub
    ' If the tab's own filters are invalid, the grid is emptied and its dependency permission
    ' disabled instead of loading data.
    If _cfg.DataBinder.ProjectQuality_ByTeamMemberRoleTabFilters_IsValid Then
      With _cfg.Fields
        If Not .ProjectQuality_ByTeamMemberRoleGrid.IsInitialised Then
          .ProjectQuality_ByTeamMemberRoleGrid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse .ProjectQuality_ByTeamMemberRoleGrid.IsDirty OrElse Not ProjectQuality_ByTeamMemberRoleGrid_DATA.IsValid Then
          _cfg.DataBinder.Refresh_ProjectQuality_ByTeamMemberRoleGrid()
          .ProjectQuality_ByTeamMemberRoleGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
      End With
    Else
      _cfg.Fields.ProjectQuality_ByTeamMemberRoleGrid.Clear
      _cfg.Fields.ProjectQuality_ByTeamMemberRoleGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
    End If
  End Sub

  ''' <summary>
  ''' Mirrors the by-role tab refresh for the report tab, with its own filter validity check and
  ''' grid.
  ''' </summary>
  Public Sub RefreshGrids_ProjectQuality_ReportTab(sender As Object, e As EventArgs)
    If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub
    If _cfg.DataBinder.ProjectQuality_ReportTabFilters_IsValid Then
      With _cfg.Fields
        If Not .ProjectQuality_ReportGrid.IsInitialised Then
          .ProjectQuality_ReportGrid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse .ProjectQuality_ReportGrid.IsDirty OrElse Not ProjectQuality_ReportGrid_DATA.IsValid Then
          _cfg.DataBinder.Refresh_ProjectQuality_ReportGrid()
          .ProjectQuality_ReportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
      End With
    Else
      _cfg.Fields.ProjectQuality_ReportGrid.Clear
      _cfg.Fields.ProjectQuality_ReportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
    End If
  End Sub

#Region "GRID Button Actions"

  ''' <summary>
  ''' Only the edit-performance button name is handled; any other name falls through the Select Case
  ''' and does nothing.
  ''' </summary>
  Public Sub ProjectQuality_ByTeamMemberGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "PROJECTQUALITY_BYTEAMMEMBERGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON"
          ' A row without a team member UID opens nothing.
          If row.Value(.ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID) IsNot Nothing Then
            ' Opens a new instance of this same screen type on its by-role tab, carrying the
            ' current date range and common filters plus the row's team member, so the drill-down
            ' starts from the same filters.
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With { .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value, .DateTo = _cfg.Fields.DateToFilterDatePicker.Value, .IsProjectQuality_ByTeamMemberRoleTab = True, .JobTitleGroupID = _cfg.Fields.JobTitleGroupIDFilterComboBox.SelectedValue, .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,.ParentUserGroupID = _cfg.Fields.ParentUserGroupIDFilterComboBox.SelectedValue, .TeamMemberUID = row.Value(Fields.ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID) }, False)
          End If
      End Select
    End With
  End Sub

  Public Sub ProjectQuality_ByTeamMemberRoleGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "PROJECTQUALITY_BYTEAMMEMBERROLEGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON"
          ' From a by-role row, drills into this same screen type on its report tab, adding the
          ' row's team role as the report tab's role filter together with the row's team member.
          If row.Value(.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID) IsNot Nothing Then
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value, .DateTo = _cfg.Fields.DateToFilterDatePicker.Value, .IsProjectQuality_ReportTab = True, .JobTitleGroupID = _cfg.Fields.JobTitleGroupIDFilterComboBox.SelectedValue, .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue, .ParentUserGroupID = _cfg.Fields.ParentUserGroupIDFilterComboBox.SelectedValue, .ProjectQuality_Report_TeamRoleID = row.Value(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamRoleID), .TeamMemberUID = row.Value(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID) }, False)
          End If
      End Select
    End With
  End Sub

  Public Sub ProjectQuality_ReportGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON"
          ' The check is on the row's ProjectQualityID, but the project details screen is opened
          ' with the row's ProjectID.
          If row.Value(.ProjectQuality_ReportGrid_Columns.ProjectQualityID) IsNot Nothing Then
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.Details.Configuration), New TELRAREL.Main.Screens.Project.Details.SpawnParameters With {.ProjectID = row.Value(Fields.ProjectQuality_ReportGrid_Columns.ProjectID) }, False)
          End If
      End Select
    End With
  End Sub

#End Region

#Region "GRID Row DoubleClick"

  ''' <summary>
  ''' A double-click runs the edit button's action only if that button could be used.
  ''' </summary>
  Friend Sub ProjectQuality_ByTeamMemberGrid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)
    With _cfg.Fields
      ' AndAlso binds tighter than OrElse, so this is Enabled OrElse (EnabledIfAllowed AndAlso not
      ' a data action AndAlso not modal); an Enabled button passes whatever the other two flags
      ' are.
      If Fields.ProjectQuality_ByTeamMemberGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse Fields.ProjectQuality_ByTeamMemberGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfAllowed AndAlso Not Fields.ProjectQuality_ByTeamMemberGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton.IsDataAction AndAlso Not Fields.ProjectQuality_ByTeamMemberGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton.ControlPermissions.IsModal Then
        ProjectQuality_ByTeamMemberGrid_ButtonClick(sender, "PROJECTQUALITY_BYTEAMMEMBERGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON", row)
      End If
    End With
  End Sub

  Friend Sub ProjectQuality_ByTeamMemberRoleGrid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)
    With _cfg.Fields
      ' Same permission test as the team-member grid, applied to the by-role grid's edit button.
      If Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfAllowed AndAlso Not Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton.IsDataAction AndAlso Not Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton.ControlPermissions.IsModal Then
        ProjectQuality_ByTeamMemberRoleGrid_ButtonClick(sender, "PROJECTQUALITY_BYTEAMMEMBERROLEGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON", row)
      End If
    End With
  End Sub

  Friend Sub ProjectQuality_ReportGrid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)
    With _cfg.Fields
      ' Same test again, applied to the report grid's edit-project button.
      If Fields.ProjectQuality_ReportGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse Fields.ProjectQuality_ReportGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfAllowed AndAlso Not Fields.ProjectQuality_ReportGrid_Columns.EditProjectButton.IsDataAction AndAlso Not Fields.ProjectQuality_ReportGrid_Columns.EditProjectButton.ControlPermissions.IsModal Then
        ProjectQuality_ReportGrid_ButtonClick(sender, "PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON", row)
      End If
    End With
  End Sub

#End Region

#Region "Confirm Filter Requirements"

  ''' <summary>
  ''' Validates the common filters, then forces a full reload of every grid.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      Dim errorMessages As New List(Of String)

      ' Only the date order is checked here; messages are collected in a list and joined with line
      ' breaks, so more checks can be added to the same dialog.
      If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
        errorMessages.Add("'Project Completed Date From' cannot be after 'Project Completed Date To'")
      End If

      ' Any error stops the filter: caches and the filter-clicked flag are left untouched.
      If errorMessages.Count > 0 Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages), False)
        Exit Sub
      End If

      'Reset the Cached Grid Data before clicking Filter button because lang to wait
      ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
      ' All three caches are cleared, not just the one on the visible tab, so every tab reloads
      ' under the new filters.
      ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
      ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

      ' The flag must be set before Refresh, which runs with it set; the filter-change handlers
      ' reset it to False.
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh

    End With

  End Sub

#Region "TEXTBOX Type Filter Events"


#End Region

#Region "TICKSLIDER Type Filter Events"


#End Region

#Region "DATETIMEPICKER Type Filter Events"


#End Region

#Region "MULTIVALUECOMBOBOX  Type Filter Events"


#End Region

#Region "MULTICHECKEDCOMBOLIST Type Filter Events"


#End Region

#Region "COMBOBOX Type Filter Events"


#End Region

#End Region

#Region "Filter Events OnClicks and SelectedValueChanged"

  ''' <summary>
  ''' Resets the screen to its unfiltered state: caches, spawn parameters, each filter control, then
  ''' a refresh.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
      ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
      ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

      ' Replacing the spawn parameters with a fresh instance drops any values the screen was
      ' opened with, so they are not applied on the refresh below.
      _cfg.SpawnParameters = New SpawnParameters

      ' Filters are cleared by setting each Value or SelectedValue to Nothing, including both
      ' tab-only team role filters.
      .DateFromFilterDatePicker.Value = Nothing
      .DateToFilterDatePicker.Value = Nothing
      .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
      .JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
      .ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
      .LocationIDFilterComboBox.SelectedValue = Nothing
      .ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.SelectedValue = Nothing
      .ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = Nothing

      ' Cleared back to False so the refresh below runs as if Filter had not been clicked.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh

    End With
  End Sub

  ''' <summary>
  ''' After collapsing the filter panel, focus moves forward from the first child of the content
  ''' panel.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' The content panel must be a TableLayoutPanel with at least one child control, or the cast or
    ' Controls(0) throws here.
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
  End Sub

  ''' <summary>
  ''' After expanding the panel, focus goes to the first filter so the user can type at once.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter
  End Sub

  ''' <summary>
  ''' Shared handling for a change to any common filter: enable or disable Filter, drop all cached
  ''' grid data, hide results once the screen is initialised, and recompute export state.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' ModalPermissionType is the layer set here; the Alt+F shortcut checks the resulting
        ' CurrentPermissionType before clicking.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Clearing all three caches makes GetState report True, so RefreshState below disables all
        ' three export buttons until the user filters again.
        ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

        ' During initial setup the content stays visible and the flag is left alone; only changes
        ' made afterwards hide results that no longer match the filters.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Identical to the date-from handler, for the date-to picker.
  ''' </summary>
  Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Identical to the date handlers, for the team member filter.
  ''' </summary>
  Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "TeamMemberUIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "TeamMemberUIDFilterComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Identical to the other common filter handlers, for the job title group filter.
  ''' </summary>
  Public Sub JobTitleGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "JobTitleGroupIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "JobTitleGroupIDFilterComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Identical to the other common filter handlers, for the parent user group filter.
  ''' </summary>
  Public Sub ParentUserGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ParentUserGroupIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ParentUserGroupIDFilterComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Identical to the other common filter handlers, for the location filter.
  ''' </summary>
  Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#Region "Tabs in current screen"

#Region "TabFilters"

#Region "TAB-SPECIFIC"

  ''' <summary>
  ''' A tab-only filter affects just the by-role grid, so only its cache is cleared and the other
  ''' tabs keep their data.
  ''' </summary>
  Public Sub ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        ' The tally is raised around the cache clear so any refresh triggered during it exits
        ' early; once the count falls back, the explicit refresh below runs.
        _cfg.TabFilterEventTally.Increment()
        ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
        _cfg.TabFilterEventTally.Decrement()

        ' Called through the configuration's BusinessLogic reference rather than directly; it
        ' still runs the in-progress guard and the tab-filter validity check.
        _cfg.BusinessLogic.RefreshGrids_ProjectQuality_ByTeamMemberRoleTab(sender, e)

      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the by-role team role filter, limited to the report grid's cache and refresh.
  ''' </summary>
  Public Sub ProjectQuality_Report_TeamRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        _cfg.TabFilterEventTally.Increment()
        ProjectQuality_ReportGrid_DATA.CacheItem = Nothing
        _cfg.TabFilterEventTally.Decrement()

        _cfg.BusinessLogic.RefreshGrids_ProjectQuality_ReportTab(sender, e)

      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ProjectQuality_Report_TeamRoleIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "ProjectQuality_Report_TeamRoleIDFilterComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#End Region

#End Region

#End Region

#End Region

#Region "Leave() Events - NOT SelectedValueChanged()"

  ''' <summary>
  ''' Range checks run when focus leaves the picker rather than on every value change.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Out-of-range dates are reported and then cleared, not clamped to the limit.
      If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd MMM yyyy}", False)
        .DateFromFilterDatePicker.Value = Nothing
      End If
      ' Re-reads Value, so a date already cleared by the minimum check is skipped here and at most
      ' one message is shown.
      If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd MMM yyyy}", False)
        .DateFromFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same leave-time range checks for the date-to picker.
  ''' </summary>
  Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd MMM yyyy}", False)
        .DateToFilterDatePicker.Value = Nothing
      End If
      If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd MMM yyyy}", False)
        .DateToFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

#End Region

#Region "State"

  ''' <summary>
  ''' Builds the screen state from a single Boolean that is True only when all three grid caches are
  ''' empty; one cached grid is enough to make it False.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(ProjectQuality_ByTeamMemberGrid_DATA.CacheItem Is Nothing AndAlso ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem Is Nothing AndAlso ProjectQuality_ReportGrid_DATA.CacheItem Is Nothing)
    End With
  End Function

  ''' <summary>
  ''' Recomputes CurrentState and reapplies permissions to the three tabs and three export buttons;
  ''' the filter-change handlers call it after clearing caches.
  ''' </summary>
  Public Sub RefreshState()
    Try
      ' Skipped while a screen-wide tab-filter refresh is running, so permissions are not applied
      ' from a half-updated state.
      If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
      With _cfg.Fields
        _currentState = GetState()

        ' Each permission is reset before the state layer is set, so a Disabled left from an
        ' earlier call does not persist once data is cached again.
        .ProjectQuality_ByTeamMemberTab.ControlPermissions.ResetState()
        .ProjectQuality_ByTeamMemberRoleTab.ControlPermissions.ResetState()
        .ProjectQuality_ReportTab.ControlPermissions.ResetState()
        .ExportProjectQuality_ByTeamMemberButton.ControlPermissions.ResetState()
        .ExportProjectQuality_ByTeamRoleButton.ControlPermissions.ResetState()
        .ExportProjectQuality_TeamMemberBreakdownButton.ControlPermissions.ResetState()

        ' All three exports are disabled together; none can run while the state reports an invalid
        ' grid.
        If _currentState.HasInvalidGrid Then
          .ExportProjectQuality_ByTeamMemberButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          .ExportProjectQuality_ByTeamRoleButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          .ExportProjectQuality_TeamMemberBreakdownButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        ' Nothing changes on screen until ApplyPermissionType runs, so it must come after the
        ' state layer is set.
        .ExportProjectQuality_ByTeamMemberButton.ControlPermissions.ApplyPermissionType()
        .ExportProjectQuality_ByTeamRoleButton.ControlPermissions.ApplyPermissionType()
        .ExportProjectQuality_TeamMemberBreakdownButton.ControlPermissions.ApplyPermissionType()

        .ProjectQuality_ByTeamMemberTab.ControlPermissions.ApplyPermissionType()
        .ProjectQuality_ByTeamMemberRoleTab.ControlPermissions.ApplyPermissionType()
        .ProjectQuality_ReportTab.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "RefreshState")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\BusinessLogic.vb", "RefreshState")
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

End Class

End Namespace
