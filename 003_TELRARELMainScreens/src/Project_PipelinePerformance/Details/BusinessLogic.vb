' Drives a four-tab pipeline performance screen: two summary grids and two detail grids share a
' report-date filter and a no-parent-project checkbox, and each detail tab adds its own combo box
' filters. Filter changes clear the cached data of the affected grids. The tab refresh methods
' then reload a grid only when the screen is not yet initialised, the grid is dirty or its data
' holder reports invalid data. RefreshState builds a State from whether all four caches are empty
' and uses it to decide whether the five export buttons are hidden. Summary-row buttons open
' another instance of this screen narrowed to one KPI status or team role, detail-row buttons open
' the project details screen, and double-clicks reuse those button handlers under a permission
' check. Keyboard, filter-control and state handlers send failures to _cfg.SetAbortAndClose, while
' the export handlers only log the error and show a message.
Option Explicit On
Option Strict On
Imports TELRAREL.Common.Reports.Project_PipelinePerformancePieChart.Custom
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Helpers

Namespace Project_PipelinePerformance.Details

  Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration shared by every handler here: it supplies the controls (Fields), the
    ''' DataBinder that fills the grids and checks filter validity, the screen flags such as
    ''' IsInitialised and IsFilterButtonClicked, and the abort-and-close mechanism.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Properties"

    ''' <summary>
    ''' Has no setter of its own; RefreshState writes it through the auto-property's implicit
    ''' _CurrentState backing field, so it holds the State computed on the most recent unsuppressed
    ''' RefreshState call and is Nothing before the first one.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Only stores the configuration and does not check it; each handler dereferences _cfg, so a
    ''' Nothing config fails on the first event, not here.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Switching tabs always asks the configuration to refresh. This does not clear any cache, so
    ''' the grid refresh methods decide for themselves whether a reload is needed.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

#Region "Export Methods"

    ''' <summary>
    ''' Builds the pie-chart report from the current filters and opens it as a PDF. Failures are
    ''' logged and shown to the user, but the screen is not aborted.
    ''' </summary>
    Public Sub ExportProject_PipelinePerformanceChartButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        Try

          ' Unlike the Excel exports, this one unwraps the date with .Value.Value. An empty date
          ' picker therefore raises an exception here, which the general Catch below reports.
          ' HasNoParentProjectFilterCheckBox.IsChecked is also unwrapped, so the checkbox must
          ' hold a definite state.
          Dim rptHelper As New ReportHelper(New TELRAREL.Common.Reports.Project_PipelinePerformancePieChart.Custom.Report(.ReportDateFilterDatePicker.Value.Value, .HasNoParentProjectFilterCheckBox.IsChecked.Value))

          ' OpenAsPDF reports failure through its Boolean result rather than by throwing, so the
          ' helper's ErrorMessage is shown only when it returns False.
          If Not rptHelper.OpenAsPDF(Nothing, Nothing) Then

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(rptHelper.ErrorMessage, False)

          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException

          ' A CacheItemException carries its own user-facing text, so it is logged and that text
          ' is shown instead of the generic message below.
          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)

        Catch ex As Exception

          MainForm.LogCustomMethodException(ex)

          ' The message for an unexpected exception reads "An error occurred while exporting the
          ' report:" followed by two line breaks and the exception's own message.
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, ex.Message), False)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Same flow as the chart export, but it builds the summary report, passes the nullable date
    ''' without unwrapping it, and opens the result as an Excel file.
    ''' </summary>
    Public Sub ExportProject_PipelinePerformanceSummaryButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        Try

          ' The report date goes in as a nullable value, so an empty picker reaches the report
          ' unchanged and is not rejected here.
          Dim rptHelper As New ReportHelper(New TELRAREL.Common.Reports.Project_PipelinePerformanceSummary.Excel.Report(.ReportDateFilterDatePicker.Value, .HasNoParentProjectFilterCheckBox.IsChecked.Value))

          If Not rptHelper.OpenAsExcel(Nothing, Nothing) Then

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(rptHelper.ErrorMessage, False)

          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException

          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)

        Catch ex As Exception

          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, ex.Message), False)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Excel export of the detail pipeline performance report. Error handling matches the other
    ''' exports: the failure is logged, a message is shown and the screen stays open.
    ''' </summary>
    Public Sub ExportProject_PipelinePerformanceButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        Try

          Dim rptHelper As New ReportHelper(New TELRAREL.Common.Reports.Project_PipelinePerformance.Excel.Report(.ReportDateFilterDatePicker.Value, .HasNoParentProjectFilterCheckBox.IsChecked.Value))

          If Not rptHelper.OpenAsExcel(Nothing, Nothing) Then

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(rptHelper.ErrorMessage, False)

          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException

          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)

        Catch ex As Exception

          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, ex.Message), False)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Excel export of the by-team-role summary report, built from the same report-date and
    ''' no-parent-project filters as the other exports.
    ''' </summary>
    Public Sub ExportProject_PipelinePerformanceByTeamRoleSummaryButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        Try

          Dim rptHelper As New ReportHelper(New TELRAREL.Common.Reports.Project_PipelinePerformanceByTeamRoleSummary.Excel.Report(.ReportDateFilterDatePicker.Value, .HasNoParentProjectFilterCheckBox.IsChecked.Value))

          If Not rptHelper.OpenAsExcel(Nothing, Nothing) Then

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(rptHelper.ErrorMessage, False)

          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException

          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)

        Catch ex As Exception

          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, ex.Message), False)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Excel export of the by-team-role detail report. Only the date and checkbox filters reach the
    ''' report; the tab's combo box filters are not passed.
    ''' </summary>
    Public Sub ExportProject_PipelinePerformanceByTeamRoleButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        Try

          Dim rptHelper As New ReportHelper(New TELRAREL.Common.Reports.Project_PipelinePerformanceByTeamRole.Excel.Report(.ReportDateFilterDatePicker.Value, .HasNoParentProjectFilterCheckBox.IsChecked.Value))

          If Not rptHelper.OpenAsExcel(Nothing, Nothing) Then

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(rptHelper.ErrorMessage, False)

          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException

          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)

        Catch ex As Exception

          MainForm.LogCustomMethodException(ex)

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, ex.Message), False)

        End Try

      End With

    End Sub

#End Region

#Region "Control Keyboard Shortcut Methods"

    ''' <summary>
    ''' Maps screen shortcuts to actions. F11 and Alt+C are deliberately swallowed, F4 highlights
    ''' the filter panel toggle, and Alt+F or Alt+L run the filter or clear-filter buttons only when
    ''' those buttons are currently Enabled.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

      Try

        With _cfg
          ' Select Case True runs the first Case whose condition is True, so the order matters.
          ' With Alt+C, the Alt+C case exits before any later case is tested.
          Select Case True

            Case e.KeyCode = Keys.F11
              Exit Sub


            Case e.Alt And (e.KeyCode = Keys.C)
              Exit Sub

            Case e.KeyCode = Keys.F4
              ' A zero-width expanded filter column means the panel is collapsed, so the expand
              ' button is highlighted; at any other width the collapse button is highlighted
              ' instead.
              If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                _cfg.Fields.FilterPanelExpandButton.Highlight()
              Else
                _cfg.Fields.FilterPanelCollapseButton.Highlight()
              End If

            Case e.Alt And (e.KeyCode = Keys.F)
              ' The permission check stops the shortcut from running a filter the user could not
              ' click. Selecting the button first moves focus to it, as a real click would, before
              ' the handler runs.
              If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                .Fields.FilterPanelFilterButton.Select()
                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
              End If

            Case e.Alt And (e.KeyCode = Keys.L)
              If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                .Fields.FilterPanelClearButton.Select()
                ' Calls the clear handler through _cfg.BusinessLogic, the configuration's business
                ' logic object, and passes Nothing for both sender and event arguments, which
                ' ClearFilterButton_Click does not read.
                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
              End If

            Case Else
              Exit Sub

          End Select

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException

        ' A ScreenDataException supplies its own message, parameter text and user message for the
        ' abort record; any other exception is passed with no extra details.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' This test must occur in the Finally section of the Try block and will trap exits from any Catch statement
        If _cfg.IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#End Region

#Region "Control GotFocus Methods"

#End Region

#Region "Tab Refresh Methods"

    ''' <summary>
    ''' The summary tab has no tab-specific filters, so this refresh does not check filter validity
    ''' or the filter-refresh guard. It initialises the grid on first use, then reloads only when
    ''' needed.
    ''' </summary>
    Public Sub RefreshGrids_Project_PipelinePerformanceSummaryTab(sender As Object, e As EventArgs)

      With _cfg.Fields

        If Not .Project_PipelinePerformanceSummaryGrid.IsInitialised Then
          .Project_PipelinePerformanceSummaryGrid.Initialise()
        End If

        ' A reload happens when the screen is still initialising, the grid has been marked dirty,
        ' or its data holder is invalid; clearing CacheItem in the filter handlers is how the data
        ' is forced to reload here.
        If Not _cfg.IsInitialised OrElse .Project_PipelinePerformanceSummaryGrid.IsDirty OrElse Not Project_PipelinePerformanceSummaryGrid_DATA.IsValid Then

          _cfg.DataBinder.Refresh_Project_PipelinePerformanceSummaryGrid()
          ' After the data is loaded, the grid's dependency permission is set back to Enabled,
          ' reversing any Hidden value set when filters were invalid.
          .Project_PipelinePerformanceSummaryGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

        End If

      End With

    End Sub

    ''' <summary>
    ''' Detail tab refresh. It is called both as a tab event and directly by this tab's combo box
    ''' handler, and it defers to any filter refresh that is running or any filter events still
    ''' counted.
    ''' </summary>
    Public Sub RefreshGrids_Project_PipelinePerformanceTab(sender As Object, e As EventArgs)

      ' Exit this method if Filters are Refreshing or changing with this method
      If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
        Exit Sub
      End If

      ' When the tab's filters are invalid the grid is cleared and hidden, not loaded. A valid
      ' filter set follows the same lazy initialise-then-conditional-reload path as the summary
      ' tab.
      Select Case _cfg.DataBinder.Project_PipelinePerformanceTabFilters_IsValid

        Case True

          With _cfg.Fields

            If Not .Project_PipelinePerformanceGrid.IsInitialised Then
              .Project_PipelinePerformanceGrid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse .Project_PipelinePerformanceGrid.IsDirty OrElse Not Project_PipelinePerformanceGrid_DATA.IsValid Then

              _cfg.DataBinder.Refresh_Project_PipelinePerformanceGrid()
              .Project_PipelinePerformanceGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End If

          End With


        Case False

          ' The grid is cleared before it is hidden, so rows from an earlier valid filter are not
          ' kept behind a hidden grid and shown again later.
          _cfg.Fields.Project_PipelinePerformanceGrid.Clear()
          _cfg.Fields.Project_PipelinePerformanceGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

      End Select

    End Sub

    ''' <summary>
    ''' Same refresh logic as the pipeline summary tab, applied to the by-team-role summary grid.
    ''' </summary>
    Public Sub RefreshGrids_Project_PipelinePerformanceByTeamRoleSummaryTab(sender As Object, e As EventArgs)

      With _cfg.Fields

        If Not .Project_PipelinePerformanceByTeamRoleSummaryGrid.IsInitialised Then
          .Project_PipelinePerformanceByTeamRoleSummaryGrid.Initialise()
        End If

        If Not _cfg.IsInitialised OrElse .Project_PipelinePerformanceByTeamRoleSummaryGrid.IsDirty OrElse Not Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.IsValid Then

          _cfg.DataBinder.Refresh_Project_PipelinePerformanceByTeamRoleSummaryGrid()
          .Project_PipelinePerformanceByTeamRoleSummaryGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

        End If

      End With

    End Sub

    ''' <summary>
    ''' Same refresh logic as the pipeline detail tab: it is guarded by the filter-refresh flags and
    ''' by this tab's own filter validity.
    ''' </summary>
    Public Sub RefreshGrids_Project_PipelinePerformanceByTeamRoleTab(sender As Object, e As EventArgs)

      ' Exit this method if Filters are Refreshing or changing with this method
      If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
        Exit Sub
      End If

      Select Case _cfg.DataBinder.Project_PipelinePerformanceByTeamRoleTabFilters_IsValid

        Case True

          With _cfg.Fields

            If Not .Project_PipelinePerformanceByTeamRoleGrid.IsInitialised Then
              .Project_PipelinePerformanceByTeamRoleGrid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse .Project_PipelinePerformanceByTeamRoleGrid.IsDirty OrElse Not Project_PipelinePerformanceByTeamRoleGrid_DATA.IsValid Then

              _cfg.DataBinder.Refresh_Project_PipelinePerformanceByTeamRoleGrid()
              .Project_PipelinePerformanceByTeamRoleGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End If

          End With


        Case False

          _cfg.Fields.Project_PipelinePerformanceByTeamRoleGrid.Clear()
          _cfg.Fields.Project_PipelinePerformanceByTeamRoleGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

      End Select

    End Sub

#End Region

#Region "Spawn Methods"

    ''' <summary>
    ''' Handles the view button on a summary row by opening another instance of this same screen,
    ''' preset to the detail tab and narrowed to that row's KPI status.
    ''' </summary>
    Public Sub Project_PipelinePerformanceSummaryGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case Fields.Project_PipelinePerformanceSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlName
            ' Rows with no KPI status value are ignored, so a click on such a row opens nothing
            ' and gives no feedback.
            If Not row.Value(Fields.Project_PipelinePerformanceSummaryGrid_Columns.KPIStatusID) Is Nothing Then
              ' The spawned screen receives a copy of the current report date and checkbox state,
              ' so it shows the same period as this screen. The row's value is cast to Nullable(Of
              ' Integer); a value of any other boxed type would fail the cast.
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With
              {
                .HasNoParentProject = _cfg.Fields.HasNoParentProjectFilterCheckBox.IsChecked,
                .IsProject_PipelinePerformanceTab = True,
                .Project_PipelinePerformance_InHouseKPIStatusID = CType(row.Value(Fields.Project_PipelinePerformanceSummaryGrid_Columns.KPIStatusID), System.Nullable(Of Integer)),
                .ReportDate = _cfg.Fields.ReportDateFilterDatePicker.Value
              },
              False)
            End If
        End Select
      End With
    End Sub

    ''' <summary>
    ''' The edit button on a detail row opens the separate project details screen for that row's
    ''' ProjectID; rows without a ProjectID are ignored.
    ''' </summary>
    Public Sub Project_PipelinePerformanceGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case Fields.Project_PipelinePerformanceGrid_Columns.EditProjectButton.ControlName
            If Not row.Value(Fields.Project_PipelinePerformanceGrid_Columns.ProjectID) Is Nothing Then
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.Details.Configuration), New TELRAREL.Main.Screens.Project.Details.SpawnParameters With
              {
                .ProjectID = CType(row.Value(Fields.Project_PipelinePerformanceGrid_Columns.ProjectID), System.Nullable(Of Integer))
              },
              False)
            End If
        End Select
      End With
    End Sub

    ''' <summary>
    ''' By-team-role counterpart of the summary view button: it opens this screen on the
    ''' by-team-role detail tab, filtered to the row's team role and carrying over the current date
    ''' and checkbox.
    ''' </summary>
    Public Sub Project_PipelinePerformanceByTeamRoleSummaryGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlName
            If Not row.Value(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.TeamRoleID) Is Nothing Then
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With
              {
                .HasNoParentProject = _cfg.Fields.HasNoParentProjectFilterCheckBox.IsChecked,
                .IsProject_PipelinePerformanceByTeamRoleTab = True,
                .Project_PipelinePerformanceByTeamRole_TeamRoleID = CType(row.Value(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.TeamRoleID), System.Nullable(Of Integer)),
                .ReportDate = _cfg.Fields.ReportDateFilterDatePicker.Value
              },
              False)
            End If
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Opens the project details screen from a by-team-role detail row, in the same way as the
    ''' pipeline detail grid.
    ''' </summary>
    Public Sub Project_PipelinePerformanceByTeamRoleGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.EditProjectButton.ControlName
            If Not row.Value(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectID) Is Nothing Then
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.Details.Configuration), New TELRAREL.Main.Screens.Project.Details.SpawnParameters With
              {
                .ProjectID = CType(row.Value(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectID), System.Nullable(Of Integer))
              },
              False)
            End If
        End Select
      End With
    End Sub

#End Region

#Region "Row Double-Click Methods"

    ''' <summary>
    ''' A double-click reuses the view button's action, so it follows that button's permissions
    ''' instead of running on its own.
    ''' </summary>
    Friend Sub Project_PipelinePerformanceSummaryGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        ' The action runs when the button is Enabled, or when it is ReadOnly but neither changes
        ' data nor is held by a modal state. For example, a ReadOnly view button that is not a
        ' data action still opens the drill-down, but the same button while modal does not.
        If Fields.Project_PipelinePerformanceSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled _
        OrElse (Fields.Project_PipelinePerformanceSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso _
                Not Fields.Project_PipelinePerformanceSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.IsDataAction AndAlso _
                Not Fields.Project_PipelinePerformanceSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlPermissions.IsModal) Then

          Project_PipelinePerformanceSummaryGrid_ButtonClick(sender, Fields.Project_PipelinePerformanceSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlName, row)

        Else
          ' Do nothing

        End If

      End With

    End Sub

    ''' <summary>
    ''' Double-click on a detail row delegates to the edit button under the same
    ''' Enabled-or-harmless-ReadOnly rule.
    ''' </summary>
    Friend Sub Project_PipelinePerformanceGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If Fields.Project_PipelinePerformanceGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled _
        OrElse (Fields.Project_PipelinePerformanceGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso _
                Not Fields.Project_PipelinePerformanceGrid_Columns.EditProjectButton.IsDataAction AndAlso _
                Not Fields.Project_PipelinePerformanceGrid_Columns.EditProjectButton.ControlPermissions.IsModal) Then

          Project_PipelinePerformanceGrid_ButtonClick(sender, Fields.Project_PipelinePerformanceGrid_Columns.EditProjectButton.ControlName, row)

        Else
          ' Do nothing

        End If

      End With

    End Sub

    ''' <summary>
    ''' Same double-click rule, applied to the by-team-role summary grid's view button.
    ''' </summary>
    Friend Sub Project_PipelinePerformanceByTeamRoleSummaryGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled _
        OrElse (Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso _
                Not Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.IsDataAction AndAlso _
                Not Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlPermissions.IsModal) Then

          Project_PipelinePerformanceByTeamRoleSummaryGrid_ButtonClick(sender, Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.ViewProject_PipelinePerformanceButton.ControlName, row)

        Else
          ' Do nothing

        End If

      End With

    End Sub

    ''' <summary>
    ''' Same double-click rule, applied to the by-team-role detail grid's edit button.
    ''' </summary>
    Friend Sub Project_PipelinePerformanceByTeamRoleGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled _
        OrElse (Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso _
                Not Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.EditProjectButton.IsDataAction AndAlso _
                Not Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.EditProjectButton.ControlPermissions.IsModal) Then

          Project_PipelinePerformanceByTeamRoleGrid_ButtonClick(sender, Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.EditProjectButton.ControlName, row)

        Else
          ' Do nothing

        End If

      End With

    End Sub

#End Region

#Region "Filter Methods"

#Region "Top Filter Buttons"

    ''' <summary>
    ''' Applying the filter clears all four grid caches and marks the filter as applied; the Refresh
    ''' that follows relies on the empty caches so that every tab reloads.
    ''' </summary>
    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields

      End With

      Project_PipelinePerformanceSummaryGrid_DATA.CacheItem = Nothing
      Project_PipelinePerformanceGrid_DATA.CacheItem = Nothing
      Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CacheItem = Nothing
      Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem = Nothing

      ' The flag is set before Refresh so that the refresh can tell an explicit filter apply apart
      ' from other refreshes; the clear and value-changed handlers set it back to False.
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Restores the default filters: every cache is cleared and any values a spawning screen passed
    ''' in are dropped, then the screen refreshes without treating the result as an applied filter.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields
        Project_PipelinePerformanceSummaryGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem = Nothing

        ' Fresh spawn parameters remove any preset KPI status, team role or tab chosen by the
        ' screen that opened this one, so those values are not reapplied.
        _cfg.SpawnParameters = New SpawnParameters()

        ' The default report date is the day before the system date. Because of ?., an empty
        ' system date leaves the picker empty and does not raise an error.
        .ReportDateFilterDatePicker.Value = TELRAREL.Common.Helpers.RENNONOR.SysDate?.AddDays(-1)
        .HasNoParentProjectFilterCheckBox.IsChecked = True
        ' Each tab-specific combo box is set to no selection, so the default state places no KPI
        ' status or team role restriction on either detail tab.
        .Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.SelectedValue = Nothing
        .Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.SelectedValue = Nothing
        .Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox.SelectedValue = Nothing
        .Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox.SelectedValue = Nothing

        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' After collapsing the panel, focus moves to the control after the content panel's first
    ''' child. This assumes that panel is a TableLayoutPanel with at least one control; otherwise
    ''' the cast or Controls(0) throws.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)
      RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' Expanding the filter panel also puts focus on its first filter control, so keyboard users
    ''' can edit filters at once.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
      RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

#End Region

#Region "Filter Controls"

    ''' <summary>
    ''' A change to the report date enables the Filter button only when all filters are valid. It
    ''' also throws away every cached grid and, once the screen is initialised, hides the content
    ''' until the filter is applied again.
    ''' </summary>
    Public Sub ReportDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields
          ' The filter button's permission is set through its modal layer: Hidden, not disabled,
          ' while the filters are invalid.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If
        End With

        ' Set Cache Items to Nothing in order for the LoadDataGrids() method to repopulate the grid
        Project_PipelinePerformanceSummaryGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem = Nothing

        ' During initial load this block is skipped, so content stays visible while the screen
        ' sets its starting filter values.
        If _cfg.IsInitialised Then

          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)

        End If

        ' With all four caches now Nothing, GetState in RefreshState receives True, so the export
        ' buttons are recomputed from the cleared state.
        RefreshState()

      Catch ex As TELRAREL.Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' This test must occur in the Finally section of the Try block and will
        '   trap exits from any Catch statement
        If _cfg.IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Handles checkbox changes in the same way as the report date: it revalidates the filters,
    ''' clears every cache, hides the content after initialisation and refreshes state.
    ''' </summary>
    Public Sub HasNoParentProjectFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If
        End With

        ' Set Cache Items to Nothing in order for the LoadDataGrids() method to repopulate the grid
        Project_PipelinePerformanceSummaryGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CacheItem = Nothing
        Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then

          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)

        End If

        RefreshState()

      Catch ex As TELRAREL.Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' This test must occur in the Finally section of the Try block and will
        '   trap exits from any Catch statement
        If _cfg.IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A tab-specific filter affects only its own tab, so only the pipeline detail grid's cache is
    ''' cleared before that tab is refreshed directly.
    ''' </summary>
    Public Sub Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Increment and Decrement are paired around the cache reset, so this handler leaves the
          ' tally as it found it before the refresh below checks TabFilterEventTally.HasEvents.
          _cfg.TabFilterEventTally.Increment()
          Project_PipelinePerformanceGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()

          ' The refresh is called directly instead of waiting for a tab change, so the detail grid
          ' reflects the new selection at once, or is hidden if the filters are now invalid.
          _cfg.BusinessLogic.RefreshGrids_Project_PipelinePerformanceTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' This test must occur in the Finally section of the Try block and will
        '   trap exits from any Catch statement
        If _cfg.IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A change to the team role filter clears and refreshes only the by-team-role detail grid; the
    ''' summary grids keep their cached data.
    ''' </summary>
    Public Sub Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields

          _cfg.TabFilterEventTally.Increment()
          Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()

          _cfg.BusinessLogic.RefreshGrids_Project_PipelinePerformanceByTeamRoleTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' This test must occur in the Finally section of the Try block and will
        '   trap exits from any Catch statement
        If _cfg.IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A change to the role KPI status filter follows the same single-tab clear-and-refresh
    ''' sequence as the team role filter.
    ''' </summary>
    Public Sub Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields

          _cfg.TabFilterEventTally.Increment()
          Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()

          _cfg.BusinessLogic.RefreshGrids_Project_PipelinePerformanceByTeamRoleTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' This test must occur in the Finally section of the Try block and will
        '   trap exits from any Catch statement
        If _cfg.IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A change to the in-house KPI status filter on the by-team-role tab follows the same
    ''' single-tab clear-and-refresh sequence.
    ''' </summary>
    Public Sub Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields

          _cfg.TabFilterEventTally.Increment()
          Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()

          _cfg.BusinessLogic.RefreshGrids_Project_PipelinePerformanceByTeamRoleTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' This test must occur in the Finally section of the Try block and will
        '   trap exits from any Catch statement
        If _cfg.IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#Region "Leave Events"

    ''' <summary>
    ''' Validates the typed date when focus leaves the picker. Out-of-range dates are reported and
    ''' then cleared, not clamped to the limit.
    ''' </summary>
    Public Sub ReportDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Example: with a MinValue of 01 Jan 2000, leaving the picker at 15 Dec 1999 shows "'Date'
        ' cannot be before 01 Jan 2000" and empties the picker.
        If .ReportDateFilterDatePicker.Value.HasValue AndAlso .ReportDateFilterDatePicker.Value < .ReportDateFilterDatePicker.MinValue Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Date' cannot be before {0:dd MMM yyyy}", .ReportDateFilterDatePicker.MinValue), False)
          .ReportDateFilterDatePicker.Value = Nothing
        End If
        ' This check runs after the MinValue check, but a date cleared there no longer HasValue,
        ' so at most one message appears for each Leave.
        If .ReportDateFilterDatePicker.Value.HasValue AndAlso .ReportDateFilterDatePicker.Value > .ReportDateFilterDatePicker.MaxValue Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Date' cannot be after {0:dd MMM yyyy}", .ReportDateFilterDatePicker.MaxValue), False)
          .ReportDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

#End Region

#End Region

#End Region

#Region "State Methods"

    ''' <summary>
    ''' Builds the screen State from one flag that is True only when all four grid caches are empty,
    ''' the situation produced by the filter-change and filter-button handlers.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Project_PipelinePerformanceSummaryGrid_DATA.CacheItem Is Nothing _
                         AndAlso Project_PipelinePerformanceGrid_DATA.CacheItem Is Nothing _
                         AndAlso Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CacheItem Is Nothing _
                         AndAlso Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem Is Nothing)
      End With
    End Function

    ''' <summary>
    ''' Recomputes control permissions from the current cache state. Every tab and export button is
    ''' reset first, state-based restrictions are then added, and the final permission is applied
    ''' last, so restrictions from earlier calls do not build up.
    ''' </summary>
    Public Sub RefreshState()

      Try

        ' Suppress the RefreshState() method if the Filters are being refreshed
        ' This safeguard is to avoid RefreshState() being called twice as the
        '   Filters refresh sequence will invoke the SelectedValueChanged or
        '   SelectedIndexChanged event as a standard behaviour for a ComboBox.
        If _cfg.IsScreenTabFilterRefreshInProgress Then
          Return
        End If

        With _cfg.Fields
          ' The State is stored before the permissions are changed, so CurrentState already
          ' matches the values applied below.
          _currentState = GetState()

          ' Reset all Control Permissions to Enabled unless modified by custom code
          .Project_PipelinePerformanceSummaryTab.ControlPermissions.ResetState()
          .Project_PipelinePerformanceTab.ControlPermissions.ResetState()
          .Project_PipelinePerformanceByTeamRoleSummaryTab.ControlPermissions.ResetState()
          .Project_PipelinePerformanceByTeamRoleTab.ControlPermissions.ResetState()
          .ExportProject_PipelinePerformanceChartButton.ControlPermissions.ResetState()
          .ExportProject_PipelinePerformanceSummaryButton.ControlPermissions.ResetState()
          .ExportProject_PipelinePerformanceButton.ControlPermissions.ResetState()
          .ExportProject_PipelinePerformanceByTeamRoleSummaryButton.ControlPermissions.ResetState()
          .ExportProject_PipelinePerformanceByTeamRoleButton.ControlPermissions.ResetState()

          ' Customise the PermissionTypes as necessary (using CacheItem Nothing test)

          If _currentState.HasInvalidGrid Then
            ' Each export button is hidden on its own under the same HasInvalidGrid condition, so
            ' one button's rule can be changed without affecting the others.
            .ExportProject_PipelinePerformanceChartButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.HasInvalidGrid Then
            .ExportProject_PipelinePerformanceSummaryButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.HasInvalidGrid Then
            .ExportProject_PipelinePerformanceButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.HasInvalidGrid Then
            .ExportProject_PipelinePerformanceByTeamRoleSummaryButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.HasInvalidGrid Then
            .ExportProject_PipelinePerformanceByTeamRoleButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          ' Apply the most restrictive PermissionType and recalculate the CurrentPermissionType
          .ExportProject_PipelinePerformanceChartButton.ControlPermissions.ApplyPermissionType()
          ' The tabs get ApplyPermissionType too, even though this method sets no state
          ' restriction on them, because their reset permissions still have to be recalculated.
          .ExportProject_PipelinePerformanceSummaryButton.ControlPermissions.ApplyPermissionType()
          .ExportProject_PipelinePerformanceButton.ControlPermissions.ApplyPermissionType()
          .ExportProject_PipelinePerformanceByTeamRoleSummaryButton.ControlPermissions.ApplyPermissionType()
          .ExportProject_PipelinePerformanceByTeamRoleButton.ControlPermissions.ApplyPermissionType()
          .Project_PipelinePerformanceSummaryTab.ControlPermissions.ApplyPermissionType()
          .Project_PipelinePerformanceTab.ControlPermissions.ApplyPermissionType()
          .Project_PipelinePerformanceByTeamRoleSummaryTab.ControlPermissions.ApplyPermissionType()
          .Project_PipelinePerformanceByTeamRoleTab.ControlPermissions.ApplyPermissionType()
        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException

        ' As in the other guarded handlers, a ScreenDataException passes its own details into the
        ' abort record, while any other exception is recorded without extra text.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' This test must occur in the Finally section of the Try block and will
        '   trap exits from any Catch statement
        If _cfg.IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#End Region

#Region "Triggers"

#End Region

#End Region

  End Class

End Namespace
