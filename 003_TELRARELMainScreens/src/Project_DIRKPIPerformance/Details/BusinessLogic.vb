' Drives a report screen with a summary grid tab and a detail grid tab, both filtered by a
' completed-date range, team role, office, workflow type and a no-parent-project checkbox. Each
' filter edit clears both grids' cached data, which the grids read through members accessed by
' type name. It then hides the content until Filter is pressed again and calls RefreshState, which
' makes both Excel exports unavailable while both caches are empty. Filter and Clear empty the
' caches and call the configuration's Refresh, and the grid refresh methods reload a grid when the
' configuration is not initialised, the grid is dirty or its data is invalid. Grid buttons and row
' double-clicks open other screens seeded from the current filters and the clicked row. Handler
' failures go to SetAbortAndClose, and each Finally calls ScreenCriticalError once the
' configuration is flagged to abort.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Reports.Project_DIRKPIPerformance
Imports TELRAREL.Common.Reports.Project_DIRKPIPerformanceSummary
Imports TELRAREL.Common.Structures
Imports RalnoRo.Reporting.Helpers
Imports System.ComponentModel
Imports TELRAREL.Main.Screens.Project.Details
Imports TELRAREL.Main.Screens.Project_DIRKPIPerformanceSummary.Details

Namespace Project_DIRKPIPerformance.Details
    ''' <summary>
    ''' Event logic for one screen instance; every control, flag and data binder it touches is
    ''' reached through the Configuration passed to the constructor.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Owning screen configuration, giving access to Fields, DataBinder, the screen flags and
        ''' the abort mechanism.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last state built by GetState; in this class only RefreshState assigns it, so it stays
        ''' Nothing until RefreshState has run once.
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


        ' Specific Screen / Tab functionality


        Friend Sub TabChanged(sender As Object, e As EventArgs)
            ' A tab switch refreshes the whole configuration rather than one grid, so whichever
            ' tab becomes visible gets the refresh path.
            Me._cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Builds the summary Excel report from the six main filter values as they stand now, not
        ''' from the values of the last Filter press. If the checkbox's IsChecked holds no value,
        ''' reading .Value throws and the general Catch below reports it.
        ''' </summary>
        Public Sub ExportProject_DIRKPIPerformanceSummaryButton_Click(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                Try
                    Dim reportHelper As New ReportHelper(New TELRAREL.Common.Reports.Project_DIRKPIPerformanceSummary.Excel.Report(
                    .DateFromFilterDatePicker.Value,
                    .DateToFilterDatePicker.Value,
                    .TeamRoleIDFilterComboBox.SelectedValue,
                    .OfficeIDFilterComboBox.SelectedValue,
                    .WorkflowTypeIDFilterComboBox.SelectedValue,
                    .HasNoParentProjectFilterCheckBox.IsChecked.Value
                ))
                    ' OpenAsExcel reports failure through its return value rather than an
                    ' exception, so its ErrorMessage has to be shown here.
                    If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbNewLine}{vbNewLine}{ex.Message}", False)
                    Exit Sub
                End Try
            End With
        End Sub


        ''' <summary>
        ''' Same flow as the summary export, but builds the detail report type. It passes the same
        ''' six main filters and leaves out the detail tab's status filter.
        ''' </summary>
        Public Sub ExportProject_DIRKPIPerformanceButton_Click(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                Try
                    Dim reportHelper As New ReportHelper(New TELRAREL.Common.Reports.Project_DIRKPIPerformance.Excel.Report(
                    .DateFromFilterDatePicker.Value,
                    .DateToFilterDatePicker.Value,
                    .TeamRoleIDFilterComboBox.SelectedValue,
                    .OfficeIDFilterComboBox.SelectedValue,
                    .WorkflowTypeIDFilterComboBox.SelectedValue,
                    .HasNoParentProjectFilterCheckBox.IsChecked.Value
                ))
                    If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbNewLine}{vbNewLine}{ex.Message}", False)
                    Exit Sub
                End Try
            End With
        End Sub


        ''' <summary>
        ''' Screen-level key handling. Each recognised key ends the method with Exit Sub, even when
        ''' the matching button lacks permission, so later checks never see that key.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With Me._cfg
                    ' F11 and Alt+C return straight away, leaving those keys to the debug toggle
                    ' and the collapse/expand handling noted below.
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    End If
                    ' Let it pass to Debug Toggle
                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If
                    ' Let it pass to Collapse/Expand FilterPanel
                    If e.KeyCode = Keys.F4 Then
                        ' A zero width on the expanded-filter column means the panel is collapsed,
                        ' so F4 highlights the Expand button; any other width highlights Collapse.
                        ' The button is only highlighted, not clicked, here.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0 Then
                            Me._cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            Me._cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If
                    ' Let it pass to Collapse/Expand FilterPanel

                    'Filter pane related buttons
                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F runs the filter only when its button is ReadWrite. The button is
                        ' selected first so focus leaves the active filter control before the
                        ' click logic runs.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    ' Alt+L mirrors Alt+F for the Clear button, with the same ReadWrite check.
                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    'Filter pane related buttons
                End With
            Catch ex As ScreenDataException
                ' ScreenDataException supplies its message, parameter text and user message to the
                ' abort; any other exception passes only the exception itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                ' Runs on every exit path, including the early Exit Subs above, so an abort
                ' flagged here or earlier always reaches the critical-error handler.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' The grid is initialised once on first use. It reloads when the configuration is not yet
        ''' initialised, the grid is dirty or its data is invalid, and the grid is marked ReadWrite
        ''' only after a reload. Unlike the detail tab, there is no tab-filter check here.
        ''' </summary>
        Public Sub RefreshGrids_Project_DIRKPIPerformanceSummaryTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
            If Not Me._cfg.Fields.Project_DIRKPIPerformanceSummaryGrid.IsInitialised Then Me._cfg.Fields.Project_DIRKPIPerformanceSummaryGrid.Initialise()
            If Not Me._cfg.IsInitialised OrElse Me._cfg.Fields.Project_DIRKPIPerformanceSummaryGrid.IsDirty OrElse Not Project_DIRKPIPerformanceSummaryGrid_DATA.IsValid Then
                Me._cfg.DataBinder.Refresh_Project_DIRKPIPerformanceSummaryGrid()
                Me._cfg.Fields.Project_DIRKPIPerformanceSummaryGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadWrite
            End If
        End Sub


        ''' <summary>
        ''' Returns at once while a screen tab filter refresh is running or the tally is non-zero,
        ''' so refreshes raised from inside a tab-filter change do not load the grid part way
        ''' through.
        ''' </summary>
        Public Sub RefreshGrids_Project_DIRKPIPerformanceTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
            If Me._cfg.IsScreenTabFilterRefreshInProgress OrElse Me._cfg.TabFilterEventTally.HasEvents Then Exit Sub
            ' With invalid tab filters the grid is emptied and marked NotAvailable instead of
            ' loaded; otherwise it follows the same initialise/reload rule as the summary tab.
            If Me._cfg.DataBinder.Project_DIRKPIPerformanceTabFilters_IsValid Then
                If Not Me._cfg.Fields.Project_DIRKPIPerformanceGrid.IsInitialised Then Me._cfg.Fields.Project_DIRKPIPerformanceGrid.Initialise()
                If Not Me._cfg.IsInitialised OrElse Me._cfg.Fields.Project_DIRKPIPerformanceGrid.IsDirty OrElse Not Project_DIRKPIPerformanceGrid_DATA.IsValid Then
                    Me._cfg.DataBinder.Refresh_Project_DIRKPIPerformanceGrid()
                    Me._cfg.Fields.Project_DIRKPIPerformanceGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadWrite
                End If
            Else
                Me._cfg.Fields.Project_DIRKPIPerformanceGrid.Clear()
                Me._cfg.Fields.Project_DIRKPIPerformanceGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.NotAvailable
            End If
        End Sub


        ''' <summary>
        ''' Only the View button is handled. A row without a RoleKPIReportStatusID is ignored.
        ''' Otherwise another screen of this same Configuration type opens on its detail tab, with
        ''' the current filters. It uses the row's TeamRoleID, not the team role combo, and the
        ''' row's status as the tab filter.
        ''' </summary>
        Public Sub Project_DIRKPIPerformanceSummaryGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With Me._cfg.Fields
                Select Case buttonName

                    Case .Project_DIRKPIPerformanceSummaryGrid_Columns.ViewDIRKPIPerformanceButton.Name
                        If row.Value(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.RoleKPIReportStatusID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {
                 .DateFrom = Me._cfg.Fields.DateFromFilterDatePicker.Value,
                 .DateTo = Me._cfg.Fields.DateToFilterDatePicker.Value,
                 .TeamRoleID = CType(row.Value(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.TeamRoleID), System.Nullable(Of Integer)),
                 .OfficeID = Me._cfg.Fields.OfficeIDFilterComboBox.SelectedValue,
                 .WorkflowTypeID = Me._cfg.Fields.WorkflowTypeIDFilterComboBox.SelectedValue,
                 .IsProject_DIRKPIPerformanceTab = True,
                 .HasNoParentProject = Me._cfg.Fields.HasNoParentProjectFilterCheckBox.IsChecked,
                 .Project_DIRKPIPerformance_RoleKPIReportStatusID = CType(row.Value(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.RoleKPIReportStatusID), System.Nullable(Of Integer))
             }, False)

                End Select
            End With
        End Sub

        ''' <summary>
        ''' Only the Edit Project button is handled. Rows with no ProjectID are ignored, and any
        ''' other row opens the project details screen for that ID.
        ''' </summary>
        Public Sub Project_DIRKPIPerformanceGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With Me._cfg.Fields
                Select Case buttonName

                    Case .Project_DIRKPIPerformanceGrid_Columns.EditProjectButton.Name
                        If row.Value(Fields.Project_DIRKPIPerformanceGrid_Columns.ProjectID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(Screens.Project.Details.Configuration), New Screens.Project.Details.SpawnParameters() With {
                 .ProjectID = CType(row.Value(Fields.Project_DIRKPIPerformanceGrid_Columns.ProjectID), System.Nullable(Of Integer))
             }, False)

                End Select
            End With
        End Sub

        ''' <summary>
        ''' AndAlso binds tighter than OrElse, so this reads: ReadWrite, or else ReadOnly and not a
        ''' data action and not modal. For example, a ReadOnly button that is a data action does
        ''' nothing on double-click. When the check passes, the View button's handler runs for the
        ''' row.
        ''' </summary>
        Friend Sub Project_DIRKPIPerformanceSummaryGrid_RowDoubleClick(sender As Object, row As GridRow)
            With Me._cfg.Fields
                If .Project_DIRKPIPerformanceSummaryGrid_Columns.ViewDIRKPIPerformanceButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite OrElse .Project_DIRKPIPerformanceSummaryGrid_Columns.ViewDIRKPIPerformanceButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso Not .Project_DIRKPIPerformanceSummaryGrid_Columns.ViewDIRKPIPerformanceButton.IsDataAction AndAlso Not .Project_DIRKPIPerformanceSummaryGrid_Columns.ViewDIRKPIPerformanceButton.ControlPermissions.IsModal Then
                    Project_DIRKPIPerformanceSummaryGrid_ButtonClick(sender, .Project_DIRKPIPerformanceSummaryGrid_Columns.ViewDIRKPIPerformanceButton.Name, row)
                End If
            End With
        End Sub


        ''' <summary>
        ''' Same precedence as the summary double-click. A ReadWrite Edit Project button always
        ''' fires; a ReadOnly one fires only when it is neither a data action nor modal.
        ''' </summary>
        Friend Sub Project_DIRKPIPerformanceGrid_RowDoubleClick(sender As Object, row As GridRow)
            With Me._cfg.Fields
                If .Project_DIRKPIPerformanceGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite OrElse .Project_DIRKPIPerformanceGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso Not .Project_DIRKPIPerformanceGrid_Columns.EditProjectButton.IsDataAction AndAlso Not .Project_DIRKPIPerformanceGrid_Columns.EditProjectButton.ControlPermissions.IsModal Then
                    Project_DIRKPIPerformanceGrid_ButtonClick(sender, .Project_DIRKPIPerformanceGrid_Columns.EditProjectButton.Name, row)
                End If
            End With
        End Sub


        ''' <summary>
        ''' Checks the date range, drops both grid caches, records that Filter was pressed and
        ''' refreshes the screen.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                Dim errors As New List(Of String)()
                Dim actQueUnComplDateFromNullable As Nullable(Of DateTime) = .DateFromFilterDatePicker.Value
                Dim actQueUnComplDateToNullable As Nullable(Of DateTime) = .DateToFilterDatePicker.Value
                ' Comparing two Nullable dates gives Nothing when either is empty, and If treats
                ' Nothing as False. So From 10 Mar with To 1 Mar is rejected, while From 10 Mar
                ' with no To passes.
                Dim dateFromIsGreaterThanTo As Nullable(Of Boolean) = actQueUnComplDateFromNullable > actQueUnComplDateToNullable
                If dateFromIsGreaterThanTo Then errors.Add("'Project Completed Date From' cannot be after 'Project Completed Date To'")
                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
                    Exit Sub
                End If
                ' Both caches are cleared before Refresh so the grids reload with the new filters.
                ' The flag is set first, so Refresh sees that Filter was pressed.
                Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
                Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                Me._cfg.IsFilterButtonClicked = True
                Me._cfg.Refresh()
            End With
        End Sub


        ''' <summary>
        ''' Resets every filter, including the detail tab's status filter, and then refreshes with
        ''' the filter flag cleared.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
                Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                ' Replaces the spawn parameters with a fresh instance, so the values this screen
                ' was opened with are no longer held by the configuration.
                Me._cfg.SpawnParameters = New SpawnParameters()
                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing
                .TeamRoleIDFilterComboBox.SelectedValue = Nothing
                .OfficeIDFilterComboBox.SelectedValue = Nothing
                .WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
                ' The checkbox is reset to checked, not cleared like the other filters.
                .HasNoParentProjectFilterCheckBox.IsChecked = True
                .Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.SelectedValue = Nothing
                Me._cfg.IsFilterButtonClicked = False
                Me._cfg.Refresh()
            End With
        End Sub


        ''' <summary>
        ''' After collapsing, focus moves starting from the first child control of the content
        ''' panel, so it does not stay on a hidden filter.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)
            Me._cfg.SelectNextControl(DirectCast(Me._cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
        End Sub


        ''' <summary>
        ''' After expanding, focus goes to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)
            Me._cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' This change handler matches the team role, office, workflow type and checkbox handlers.
        ''' It sets the Filter button's modal permission from the data binder's Filters_IsValid and
        ''' clears both caches. Once the screen is initialised, it also hides the content and clears
        ''' the filter flag, and it then rebuilds the export state.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NotAvailable
                    End If
                    ' Dropping both caches means RefreshState below builds its state from empty
                    ' caches, so both exports become NotAvailable until Filter reloads data.
                    Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                    ' Before the configuration is initialised, the content panel and filter flag
                    ' are left alone, so values set while the screen loads do not hide the
                    ' content.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence as the date-from handler, for the date-to picker.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NotAvailable
                    End If
                    Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence as the date-from handler; a team role change invalidates both grids even
        ''' though the summary export reads it.
        ''' </summary>
        Public Sub TeamRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NotAvailable
                    End If
                    Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence as the date-from handler, for the office filter.
        ''' </summary>
        Public Sub OfficeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NotAvailable
                    End If
                    Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence as the date-from handler, for the workflow type filter.
        ''' </summary>
        Public Sub WorkflowTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NotAvailable
                    End If
                    Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence as the date-from handler, for the no-parent-project checkbox's toggle.
        ''' </summary>
        Public Sub HasNoParentProjectFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NotAvailable
                    End If
                    Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The detail tab's status filter clears only the detail grid's cache. It leaves the
        ''' summary grid, the Filter button and the content panel alone, and it does not call
        ''' RefreshState.
        ''' </summary>
        Public Sub Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    ' The tally is non-zero while the cache is cleared, so a detail tab refresh
                    ' raised during that step returns early. It is lowered again before the
                    ' explicit refresh below, which then runs normally.
                    Me._cfg.TabFilterEventTally.Increment()
                    Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
                    Me._cfg.TabFilterEventTally.Decrement()
                    Me._cfg.BusinessLogic.RefreshGrids_Project_DIRKPIPerformanceTab(sender, e)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' On leaving the picker, a date outside MinValue..MaxValue is reported in dd MMM yyyy form
        ''' and the picker is emptied. Once emptied by the first check, the second check is skipped
        ''' because Value is then Nothing.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With Me._cfg.Fields

                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd MMM yyyy}", False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd MMM yyyy}", False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same bounds check as the date-from picker, applied to the date-to picker with its own
        ''' limits.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With Me._cfg.Fields

                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd MMM yyyy}", False)
                    .DateToFilterDatePicker.Value = Nothing
                End If
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd MMM yyyy}", False)
                    .DateToFilterDatePicker.Value = Nothing
                End If

            End With
        End Sub

        ' State Helpers

        Protected Function GetState() As State
            ' Passes True only when both grid caches are empty. If either grid still holds cached
            ' data the flag is False, so the exports stay available after clearing only the detail
            ' cache.
            With Me._cfg.Fields

                Return New State(
                 Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem Is Nothing AndAlso Project_DIRKPIPerformanceGrid_DATA.CacheItem Is Nothing
             )

            End With
        End Function

        ''' <summary>
        ''' Rebuilds export and tab permissions from the current cache state. Each permission set is
        ''' reset first so an earlier NotAvailable does not linger, state limits are then applied,
        ''' and the result is applied last. It does nothing while a screen tab filter refresh is
        ''' running.
        ''' </summary>
        Public Sub RefreshState()
            Try

                If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
                With Me._cfg.Fields
                    _currentState = GetState()
                    .Project_DIRKPIPerformanceSummaryTab.ControlPermissions.ResetState()
                    .Project_DIRKPIPerformanceTab.ControlPermissions.ResetState()
                    .ExportProject_DIRKPIPerformanceSummaryButton.ControlPermissions.ResetState()
                    .ExportProject_DIRKPIPerformanceButton.ControlPermissions.ResetState()
                    ' Both exports follow the same state flag, so they are always enabled or
                    ' disabled together by state.
                    If _currentState.HasInvalidGrid Then
                        .ExportProject_DIRKPIPerformanceSummaryButton.ControlPermissions.StatePermissionType = Security.PermissionType.NotAvailable
                    End If
                    If _currentState.HasInvalidGrid Then
                        .ExportProject_DIRKPIPerformanceButton.ControlPermissions.StatePermissionType = Security.PermissionType.NotAvailable
                    End If
                    .ExportProject_DIRKPIPerformanceSummaryButton.ControlPermissions.ApplyPermissionType()
                    .ExportProject_DIRKPIPerformanceButton.ControlPermissions.ApplyPermissionType()
                    ' The tabs get no state limit here; resetting and reapplying them clears any
                    ' state restriction set on them earlier.
                    .Project_DIRKPIPerformanceSummaryTab.ControlPermissions.ApplyPermissionType()
                    .Project_DIRKPIPerformanceTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                ' Same abort routing as the other handlers, so a failure while rebuilding
                ' permissions closes the screen through ScreenCriticalError.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


    End Class
End Namespace
