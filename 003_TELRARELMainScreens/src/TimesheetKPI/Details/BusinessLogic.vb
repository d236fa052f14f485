' Runs a timesheet KPI details screen with a summary tab and a per-day detail tab, both fed by the
' filter panel that the configuration object `_cfg` owns. Any change to a filter recomputes
' whether the Filter button shows, drops both grids' cached data, hides the content panel once the
' screen is initialised, and then calls RefreshState, which enables or disables the export
' buttons. The Filter button checks the date range, drops the caches and calls `_cfg.Refresh`; the
' grid refresh handlers then rebind each grid only when it is dirty, its data is invalid or the
' screen is not yet initialised. Row double-clicks and grid buttons open either another copy of
' this screen or the timesheet list screen. Handler exceptions go to SetAbortAndClose, and each
' Finally block calls ScreenCriticalError once the abort flag is set.
Imports System.Windows.Forms
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Helpers.ExportHelper
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Reports
Imports TELRAREL.Common.Reports.TimesheetKPI.Excel
Imports TELRAREL.Common.Reports.TimesheetKPI_Summary.Excel
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Timesheet.List
Imports PermissionType = RalnoRo.WinForms.Security.PermissionType

Namespace TimesheetKPI.Details
  ''' <summary>
  ''' Holds the event handlers for one screen instance and reaches every control, data binder and
  ''' flag through the configuration passed to its constructor.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Shared with the rest of the screen; the Fields, DataBinder, SpawnParameters and refresh
    ''' flags read and written below all live on it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Assigned only inside RefreshState, from GetState.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Stays Nothing until RefreshState has run past its early return at least once.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Sub New(config As Configuration)

      _cfg = config

    End Sub

    ''' <summary>
    ''' A tab switch triggers a full configuration refresh rather than a refresh of just the
    ''' selected tab's grid.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)

      _cfg.Refresh()

    End Sub

#Region "Toolbar - Buttons"

    ''' <summary>
    ''' Exports the summary report to Excel from the current filter values, whether or not the
    ''' Filter button has been clicked since they changed.
    ''' </summary>
    Sub ExportTimesheetKPI_SummaryButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          ' The six filter values go in a fixed order: date from, date to, location, team member,
          ' job title group, parent user group; the detail export below uses the same order.
          Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.TimesheetKPI_Summary.Excel.Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .LocationIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue))

          ' OpenAsExcel reports failure by returning False, and the reason is then read from
          ' ErrorMessage, so this path shows a message without throwing.
          If Not reportHelper.OpenAsExcel() Then
            MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
          End If

        Catch ex1 As CacheItemException

          ' A CacheItemException carries its own user-facing text, which is shown in place of the
          ' raw exception message.
          MainForm.LogCustomMethodException(ex1)
          MessageBoxHelper.ShowOK(ex1.UserErrorMessage)
          Return

        Catch ex2 As Exception

          MainForm.LogCustomMethodException(ex2)
          ' Produces "An error occurred while exporting the report:", then two line breaks, then
          ' the exception message.
          MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex2.Message))
          Return

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Same flow as the summary export; only the report class differs.
    ''' </summary>
    Sub ExportTimesheetKPIButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.TimesheetKPI.Excel.Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .LocationIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue))

          If Not reportHelper.OpenAsExcel() Then
            MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
          End If

        Catch ex1 As CacheItemException

          MainForm.LogCustomMethodException(ex1)
          MessageBoxHelper.ShowOK(ex1.UserErrorMessage)
          Return

        Catch ex2 As Exception

          MainForm.LogCustomMethodException(ex2)
          MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex2.Message))
          Return

        End Try

      End With

    End Sub

#End Region

#Region "KeyDown"

    ''' <summary>
    ''' Handles screen-level shortcuts: F4 highlights a filter panel button, Alt+F runs Filter and
    ''' Alt+L runs Clear.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

      Try

        With _cfg

          ' F11 and Alt+C are ignored by this handler.
          If e.KeyCode = Keys.F11 Then Exit Sub

          ' In VB `=` binds tighter than `And`, so this reads as e.Alt And (KeyCode = C).
          If e.Alt And e.KeyCode = Keys.C Then Exit Sub

          If e.KeyCode = Keys.F4 Then
            ' A zero-width expanded-filter column means the panel is collapsed, so the expand
            ' button is highlighted; otherwise the collapse button is. The shortcut only
            ' highlights a button and does not click it.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.F Then
            ' The shortcut follows the button's current permission. When the filters are invalid
            ' the value-change handlers set the button to Hidden, and Alt+F then does nothing.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelFilterButton.Select()
              ' The sender and event args are passed as Nothing; FilterButton_Click does not read
              ' either.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.L Then
            ' Alt+L runs Clear only while the Clear button is enabled, the same way Alt+F is gated
            ' above.
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

        End With

      Catch ex1 As ScreenDataException

        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
        Exit Sub

      Catch ex2 As Exception

        _cfg.SetAbortAndClose(ex2)
        Exit Sub

      Finally

        ' Finally runs on normal exit as well, so an abort flag that is already set also raises
        ' the critical error here.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

#End Region

#Region "Grids - Refresh"

    ''' <summary>
    ''' The summary tab has no tab-filter gate. It initialises its grid on first use and rebinds
    ''' only when the screen is not initialised, the grid is dirty or the cached data is invalid.
    ''' </summary>
    Public Sub RefreshGrids_TimesheetKPI_SummaryTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.TimesheetKPI_SummaryGrid.IsInitialised Then _cfg.Fields.TimesheetKPI_SummaryGrid.Initialise()

      '############# Position here any validation that is required before performing REFRESH

      If Not _cfg.IsInitialised OrElse
         _cfg.Fields.TimesheetKPI_SummaryGrid.IsDirty OrElse
         Not TimesheetKPI_SummaryGrid_DATA.IsValid Then

        _cfg.DataBinder.Refresh_TimesheetKPI_SummaryGrid()
        ' Enables the grid through its dependency permission only after a rebind; if no rebind is
        ' needed, the permission is left as it was.
        _cfg.Fields.TimesheetKPI_SummaryGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

      End If

    End Sub

    ''' <summary>
    ''' The detail tab refresh is also driven by its own tab filter, the missing-hours checkbox.
    ''' </summary>
    Public Sub RefreshGrids_TimesheetKPITab(sender As Object, e As EventArgs)

      'Note:
      'This code is not automated because some screens have a Detail Grid/Tab. We manually add this function in the "User Defined BusinessLogic" partial class
      'and when customisation COMPLETE then manually cut-n-paste into main BusinessLogic.vb partial class
      If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
      ' While TabFilterEventTally counts pending tab-filter events, refreshing is skipped, so a
      ' refresh runs only once the count is balanced.
      If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

      ' When the tab filters are invalid, the grid is emptied and hidden instead of being rebound.
      If _cfg.DataBinder.TimesheetKPITabFilters_IsValid() Then

        If Not _cfg.Fields.TimesheetKPIGrid.IsInitialised Then _cfg.Fields.TimesheetKPIGrid.Initialise()

        '############# Position here any validation that is required before performing REFRESH

        If Not _cfg.IsInitialised OrElse
           _cfg.Fields.TimesheetKPIGrid.IsDirty OrElse
           Not TimesheetKPIGrid_DATA.IsValid Then

          _cfg.DataBinder.Refresh_TimesheetKPIGrid()
          _cfg.Fields.TimesheetKPIGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        End If

      Else

        ' Clearing the grid and hiding it keeps rows bound under the previous tab filters from
        ' staying visible.
        _cfg.Fields.TimesheetKPIGrid.Clear()
        _cfg.Fields.TimesheetKPIGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden

      End If

    End Sub
#End Region

#Region "Grids - Buttons Clicked"

    ''' <summary>
    ''' The Edit button opens a new instance of this same screen. It passes on the current date
    ''' range, asks for the detail tab and narrows to the row's team member.
    ''' </summary>
    Public Sub TimesheetKPI_SummaryGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case Fields.TimesheetKPI_SummaryGrid_Columns.EditTimesheetKPIButton.Name '   "TIMESHEETKPI_SUMMARYGRID_EDITTIMESHEETKPIBUTTON"

            ' The empty Then branch means a row without a TeamMemberUID opens nothing.
            If row.Value(Fields.TimesheetKPI_SummaryGrid_Columns.TeamMemberUID) Is Nothing Then
            Else

              App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {
                                      .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value,
                                      .DateTo = _cfg.Fields.DateToFilterDatePicker.Value,
                                      .IsTimesheetKPITab = True,
                                      .TeamMemberUID = row.Value(Fields.TimesheetKPI_SummaryGrid_Columns.TeamMemberUID)
                                      }, False)
            End If
        End Select
      End With
    End Sub

    ''' <summary>
    ''' The View Timesheet button opens the timesheet list for a single day: DateFrom and DateTo are
    ''' both set to the row's TimeSheetDate, along with the row's team member and year.
    ''' </summary>
    Public Sub TimesheetKPIGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case Fields.TimesheetKPIGrid_Columns.ViewTimesheetButton.Name '   "TIMESHEETKPIGRID_VIEWTIMESHEETBUTTON"

            If row.Value(Fields.TimesheetKPIGrid_Columns.TeamMemberUID) Is Nothing Then
            Else

              App.MainForm.OpenScreen(GetType(Screens.Timesheet.List.Configuration), New Screens.Timesheet.List.SpawnParameters() With {
                                      .DateFrom = row.Value(Fields.TimesheetKPIGrid_Columns.TimeSheetDate),
                                      .DateTo = row.Value(Fields.TimesheetKPIGrid_Columns.TimeSheetDate),
                                      .TeamMemberUID = row.Value(Fields.TimesheetKPIGrid_Columns.TeamMemberUID),
                                      .TimesheetYear = row.Value(Fields.TimesheetKPIGrid_Columns.TimesheetYear)
                                      }, False)
            End If
        End Select
      End With
    End Sub

    'NOTE: The detail grid can be "row clicked" and "row double clicked", or just "row double clicked"

    Friend Sub TimesheetKPI_SummaryGrid_RowDoubleClick(sender As Object, row As GridRow)

      With _cfg.Fields

        ' AndAlso binds tighter than OrElse, so this reads as Enabled OrElse (ReadOnly AndAlso not
        ' a data action AndAlso not modal). For example, ReadOnly with IsDataAction False and
        ' IsModal False opens the screen, while Hidden or Disabled does nothing.
        If Fields.TimesheetKPI_SummaryGrid_Columns.EditTimesheetKPIButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
           Fields.TimesheetKPI_SummaryGrid_Columns.EditTimesheetKPIButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
           Fields.TimesheetKPI_SummaryGrid_Columns.EditTimesheetKPIButton.IsDataAction = False AndAlso
           Fields.TimesheetKPI_SummaryGrid_Columns.EditTimesheetKPIButton.ControlPermissions.IsModal = False Then
          ' This literal must equal the button column's Name, or the Select Case in the button
          ' handler will not match.
          TimesheetKPI_SummaryGrid_ButtonClick(sender, "TIMESHEETKPI_SUMMARYGRID_EDITTIMESHEETKPIBUTTON", row)
        End If

      End With

    End Sub

    Friend Sub TimesheetKPIGrid_RowDoubleClick(sender As Object, row As GridRow)

      With _cfg.Fields

        ' Uses the same precedence rule as the summary double-click, applied to the View Timesheet
        ' button.
        If Fields.TimesheetKPIGrid_Columns.ViewTimesheetButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
           Fields.TimesheetKPIGrid_Columns.ViewTimesheetButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
           Fields.TimesheetKPIGrid_Columns.ViewTimesheetButton.IsDataAction = False AndAlso
           Fields.TimesheetKPIGrid_Columns.ViewTimesheetButton.ControlPermissions.IsModal = False Then
          TimesheetKPIGrid_ButtonClick(sender, "TIMESHEETKPIGRID_VIEWTIMESHEETBUTTON", row)
        End If

      End With

    End Sub

#End Region

#Region "Filter - Buttons Clicked"

    ''' <summary>
    ''' Filtering runs only when every validation rule passes; failures are joined with line breaks
    ''' into one message.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Dim validationFailures As New List(Of String)

        ' The only rule checks the date order. For example, a From date after the To date adds
        ' this message and skips the refresh.
        If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
          validationFailures.Add("'Date From' cannot be after 'Date To'")
        End If

        If validationFailures.Count > 0 Then

          MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationFailures))

        Else

          ' Both grids' cached data is dropped before the refresh, so GetState and the grid
          ' refresh handlers do not see results from the old filters.
          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          TimesheetKPIGrid_DATA.CacheItem = Nothing

          ' Set before Refresh so the refresh can see that the user asked for results; every
          ' filter value-change handler resets it to False.
          _cfg.IsFilterButtonClicked = True

          _cfg.Refresh()

        End If

      End With

    End Sub

    ''' <summary>
    ''' Resets every filter to empty, sets the missing-hours checkbox back to checked and refreshes
    ''' without marking the Filter button as clicked.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
        TimesheetKPIGrid_DATA.CacheItem = Nothing

        ' Replacing the spawn parameters discards values this screen was opened with, such as the
        ' team member and dates passed by the summary grid's Edit button.
        _cfg.SpawnParameters = New SpawnParameters
        .DateFromFilterDatePicker.Value = Nothing
        .DateToFilterDatePicker.Value = Nothing
        .LocationIDFilterComboBox.SelectedValue = Nothing
        .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
        .JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
        .ParentUserGroupIDFilterComboBox.SelectedValue = Nothing

        .TimesheetKPI_IsMissingHoursFilterCheckBox.IsChecked = True
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' After collapsing, focus moves to the control following the first control in the content
    ''' panel.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
    End Sub

    ''' <summary>
    ''' After expanding, focus goes to the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' All filter value-change handlers follow this pattern: show or hide the Filter button, drop
    ''' both caches, hide the content once the screen is initialised, then recompute state.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          ' The Filter button is Hidden rather than Disabled while the filters are invalid, which
          ' also stops the Alt+F shortcut.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          TimesheetKPIGrid_DATA.CacheItem = Nothing

          ' During initial setup, while IsInitialised is False, the click flag and the content
          ' panel are left alone; after setup, content built from the old filters is hidden until
          ' Filter is clicked again.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          ' With both caches now Nothing, GetState passes True to State, and RefreshState updates
          ' the export buttons to match.
          RefreshState()

        Catch ex1 As ScreenDataException

          _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
          Exit Sub

        Catch ex2 As Exception

          _cfg.SetAbortAndClose(ex2)
          Exit Sub

        Finally

          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Same flow as the Date From handler.
    ''' </summary>
    Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          TimesheetKPIGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        Catch ex1 As ScreenDataException

          _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
          Exit Sub

        Catch ex2 As Exception

          _cfg.SetAbortAndClose(ex2)
          Exit Sub

        Finally

          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Follows the common filter pattern and also reloads the team member list so it matches the
    ''' chosen location.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          ' Cleared before the reload so that a team member chosen under the previous location is
          ' not kept.
          .TeamMemberUIDFilterComboBox.SelectedValue = Nothing

          FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, .LocationIDFilterComboBox.SelectedValue, False)

          ' A failed load becomes a ScreenDataException, which the catch below turns into
          ' abort-and-close.
          If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM)

          ' Events are suppressed while the combo is repopulated, so filling it does not run the
          ' team member change handler part-way through this handler.
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
          .TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          ' After a successful reload the team member combo is enabled through its dependency
          ' permission.
          .TeamMemberUIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          TimesheetKPIGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        Catch ex1 As ScreenDataException

          _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
          Exit Sub

        Catch ex2 As Exception

          _cfg.SetAbortAndClose(ex2)
          Exit Sub

        Finally

          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Follows the common filter pattern and has no dependent lists.
    ''' </summary>
    Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          TimesheetKPIGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        Catch ex1 As ScreenDataException

          _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
          Exit Sub

        Catch ex2 As Exception

          _cfg.SetAbortAndClose(ex2)
          Exit Sub

        Finally

          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Follows the common filter pattern and has no dependent lists.
    ''' </summary>
    Public Sub JobTitleGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          TimesheetKPIGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        Catch ex1 As ScreenDataException

          _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
          Exit Sub

        Catch ex2 As Exception

          _cfg.SetAbortAndClose(ex2)
          Exit Sub

        Finally

          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Follows the common filter pattern and has no dependent lists.
    ''' </summary>
    Public Sub ParentUserGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
          TimesheetKPIGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        Catch ex1 As ScreenDataException

          _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
          Exit Sub

        Catch ex2 As Exception

          _cfg.SetAbortAndClose(ex2)
          Exit Sub

        Finally

          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' This checkbox filters only the detail tab. It drops just that grid's cache, leaves the
    ''' summary cache in place and does not call RefreshState or hide the content.
    ''' </summary>
    Public Sub TimesheetKPI_IsMissingHoursFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Try

          ' The tally stays raised while the cache is changed, so any detail refresh triggered in
          ' that window exits early at the HasEvents check.
          _cfg.TabFilterEventTally.Increment()

          TimesheetKPIGrid_DATA.CacheItem = Nothing

          ' The tally is decremented before the refresh call so that the HasEvents check in
          ' RefreshGrids_TimesheetKPITab passes.
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_TimesheetKPITab(sender, e)

        Catch ex1 As ScreenDataException

          _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
          Exit Sub

        Catch ex2 As Exception

          _cfg.SetAbortAndClose(ex2)
          Exit Sub

        Finally

          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub

#End Region

#Region "Filter - Leave"

    ''' <summary>
    ''' Checks the date against the picker's bounds when focus leaves. An out-of-range value shows
    ''' the bound in dd MMM yyyy form and clears the date.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd MMM yyyy}")
          .DateFromFilterDatePicker.Value = Nothing
        End If

        ' The upper-bound check runs on whatever value the lower-bound check left in place.
        If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd MMM yyyy}")
          .DateFromFilterDatePicker.Value = Nothing
        End If

      End With

    End Sub

    ''' <summary>
    ''' Works the same way as the Date From check, using the Date To picker's bounds.
    ''' </summary>
    Public Sub DateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd MMM yyyy}")
          .DateToFilterDatePicker.Value = Nothing
        End If

        If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd MMM yyyy}")
          .DateToFilterDatePicker.Value = Nothing
        End If

      End With

    End Sub

#End Region

#Region "RefreshState - Code & Controls"

    ''' <summary>
    ''' Passes True to State only when both grids' cache items are Nothing; if either grid still
    ''' holds cached data, False is passed.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields

        Return New State(TimesheetKPI_SummaryGrid_DATA.CacheItem Is Nothing AndAlso
                         TimesheetKPIGrid_DATA.CacheItem Is Nothing)

      End With

    End Function

    ''' <summary>
    ''' Resets the permissions of both tabs and both export buttons, applies the state-based
    ''' disables, then applies the results. Resetting first keeps a disable from a previous state
    ''' from carrying over.
    ''' </summary>
    Public Sub RefreshState()

      Try

        ' Skipped while a screen, tab or filter refresh is in progress, which leaves the previous
        ' state and permissions in place.
        If _cfg.IsScreenTabFilterRefreshInProgress Then Return

        With _cfg.Fields

          _currentState = GetState()

          .TimesheetKPI_SummaryTab.ControlPermissions.ResetState()
          .TimesheetKPITab.ControlPermissions.ResetState()
          .ExportTimesheetKPI_SummaryButton.ControlPermissions.ResetState()
          .ExportTimesheetKPIButton.ControlPermissions.ResetState()

          If (CurrentState.HasInvalidGrid) Then .ExportTimesheetKPI_SummaryButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'DISABLED because mixing report on-screen data pulled from SP with grid-content done in the GRID.DATA module is a problem!!!

          If (CurrentState.HasInvalidGrid) Then .ExportTimesheetKPIButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'DISABLED because mixing report on-screen data pulled from SP with grid-content done in the GRID.DATA module is a problem!!!

          ' ApplyPermissionType must follow the StatePermissionType assignments above, or the
          ' disables would not take effect on the buttons.
          .ExportTimesheetKPI_SummaryButton.ControlPermissions.ApplyPermissionType()
          .ExportTimesheetKPIButton.ControlPermissions.ApplyPermissionType()

          .TimesheetKPI_SummaryTab.ControlPermissions.ApplyPermissionType()
          .TimesheetKPITab.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex1 As ScreenDataException

        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
        Exit Sub

      Catch ex2 As Exception

        _cfg.SetAbortAndClose(ex2)
        Exit Sub

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

#End Region

  End Class
End Namespace
