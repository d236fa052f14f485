' Drives a two-tab screen that reports project quality per assessor over a completed-date range,
' using two date pickers and an assessor combo box as filters. Every handler works through the
' shared configuration object _cfg, which holds the controls, the data binder and flags such as
' IsInitialised and IsFilterButtonClicked. Changing a date drops both grid caches, hides the
' results and calls RefreshState, which hides the two export buttons when the state built from the
' emptied caches reports an invalid grid. Pressing Filter validates the range, drops the caches
' and calls _cfg.Refresh so the grids reload. Handler errors are either shown to the user
' (exports) or routed to SetAbortAndClose and ScreenCriticalError.
Option Strict On
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports System.ComponentModel
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Main.Screens.Project.Details
Imports TELRAREL.Common.Services
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.Reporting.Helpers

Namespace ProjectQuality_AssessorPerformance.Details


    ''' <summary>
    ''' Keeps one Configuration for its whole lifetime and reaches every control, flag and the data
    ''' binder through it; the two ..._DATA cache holders are reset to Nothing whenever a reload
    ''' must be forced.
    ''' </summary>
    Public Class BusinessLogic

#Region " Screen-specific "

#Region "Tabs"
        ''' <summary>
        ''' Delegates entirely to _cfg.Refresh on any tab switch; no tab-specific work is done here,
        ''' so per-tab reload logic belongs in the RefreshGrids handlers.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub
#End Region

#Region "Buttons"
        ''' <summary>
        ''' Builds the by-assessor Excel report from the current From and To picker values, using
        ''' them both as the query range and, formatted as dd MMM yyyy, inside the report title, so
        ''' the title always matches the data range exported.
        ''' </summary>
        Public Sub ExportProjectQuality_ByAssessorButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Try
                    'Open report for current filter selection
                    Dim opener As New ReportHelper(New TELRAREL.Common.Reports.ProjectQuality_ByAssessor.Excel.Report($"QA By Assessor ({CType(.DateFromFilterDatePicker, DateTimePicker).Value:dd MMM yyyy} - {CType(.DateToFilterDatePicker, DateTimePicker).Value:dd MMM yyyy})",
                                                              CType(.DateFromFilterDatePicker, DateTimePicker).Value,
                                                              CType(.DateToFilterDatePicker, DateTimePicker).Value))
                    ' OpenAsExcel signals failure by returning False rather than throwing, so its
                    ' ErrorMessage has to be shown here; thrown exceptions are handled by the
                    ' Catch blocks below.
                    If Not opener.OpenAsExcel(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(opener.ErrorMessage, False)
                    End If
                Catch constructorException As CacheItemException
                    ' CacheItemException must stay above the general Exception catch or it would
                    ' never be reached; it shows the exception's UserErrorMessage instead of raw
                    ' text, and both paths log before telling the user.
                    MainForm.LogCustomMethodException(constructorException, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_ByAssessorButton_Click")
                    MessageBoxHelper.ShowOK(constructorException.UserErrorMessage, False)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_ByAssessorButton_Click")
                    ' Unexpected failures show the exception message after a blank line; unlike
                    ' the hotkey and filter handlers, export errors leave the screen open rather
                    ' than aborting it.
                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{ControlChars.CrLf}{ControlChars.CrLf}{ex.Message}", False)
                    Exit Sub
                End Try
            End With

        End Sub

        ''' <summary>
        ''' Same flow as the by-assessor export but for the breakdown report; keep the two in step
        ''' when changing the title format, date source or error handling.
        ''' </summary>
        Public Sub ExportProjectQuality_AssessorBreakdownButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Try
                    'Open report for current filter selection
                    Dim opener As New ReportHelper(New TELRAREL.Common.Reports.ProjectQuality_AssessorBreakdown.Excel.Report($"QA Assessor Breakdown ({CType(.DateFromFilterDatePicker, DateTimePicker).Value:dd MMM yyyy} - {CType(.DateToFilterDatePicker, DateTimePicker).Value:dd MMM yyyy})",
                                                              CType(.DateFromFilterDatePicker, DateTimePicker).Value,
                                                              CType(.DateToFilterDatePicker, DateTimePicker).Value))
                    If Not opener.OpenAsExcel(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(opener.ErrorMessage, False)
                    End If
                Catch constructorException As CacheItemException
                    MainForm.LogCustomMethodException(constructorException, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_AssessorBreakdownButton_Click")
                    MessageBoxHelper.ShowOK(constructorException.UserErrorMessage, False)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "ExportProjectQuality_AssessorBreakdownButton_Click")
                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{ControlChars.CrLf}{ControlChars.CrLf}{ex.Message}", False)
                    Exit Sub
                End Try
            End With

        End Sub
#End Region

#Region "Hotkeys"
        ''' <summary>
        ''' Each recognised key returns as soon as it is handled, so later checks never see it. F11
        ''' and Alt+C are swallowed with no action, and keys not listed fall through untouched.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    'Ignore F11
                    If e.KeyCode = Keys.F11 Then Exit Sub
                    'Ignore ALT + C
                    If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                    'F4: expand/collapse filter
                    If e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded-filter column means the panel is currently
                        ' collapsed, so F4 highlights the expand button; any other width
                        ' highlights the collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If

                    'ALT + F: trigger filter
                    If e.Alt And e.KeyCode = Keys.F Then
                        ' The shortcut honours the button's current permission: only Write runs
                        ' the filter, so a hidden or read-only Filter button cannot be triggered
                        ' from the keyboard. Select moves focus to the button first, as a mouse
                        ' click would.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    'ALT + L: clear filter
                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch filterEx As ScreenDataException
                ' ScreenDataException passes its own message, parameter text and user message into
                ' the abort; other exceptions pass Nothing for these. The Finally closes the
                ' screen whenever the abort flag is set, whichever catch set it.
                _cfg.SetAbortAndClose(filterEx, filterEx.Message, filterEx.ParameterText, filterEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "KeyDown")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region

#Region "Grids"
        ''' <summary>
        ''' Initialises the grid lazily on first use, then reloads only while the screen is still
        ''' initialising, when the grid is marked dirty, or when its cached data is no longer valid;
        ''' after a reload the grid's dependency permission is set back to Write.
        ''' </summary>
        Public Sub RefreshGrids_ProjectQuality_ByAssessorTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ProjectQuality_ByAssessorGrid.IsInitialised Then _cfg.Fields.ProjectQuality_ByAssessorGrid.Initialise()
            If (Not _cfg.IsInitialised) OrElse
                _cfg.Fields.ProjectQuality_ByAssessorGrid.IsDirty OrElse
                Not ProjectQuality_ByAssessorGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_ProjectQuality_ByAssessorGrid()
                _cfg.Fields.ProjectQuality_ByAssessorGrid.ControlPermissions.DependencyPermissionType = PermissionType.Write
            End If
        End Sub

        ''' <summary>
        ''' Does nothing while a tab filter refresh is running or while TabFilterEventTally reports
        ''' pending events, so filter handlers that are mid-update do not trigger a reload against
        ''' half-changed filters.
        ''' </summary>
        Public Sub RefreshGrids_ProjectQuality_ReportTab(sender As Object, e As EventArgs)
            If Not _cfg.IsScreenTabFilterRefreshInProgress Then
                If Not _cfg.TabFilterEventTally.HasEvents Then
                    If _cfg.DataBinder.ProjectQuality_ReportTabFilters_IsValid Then
                        If Not _cfg.Fields.ProjectQuality_ReportGrid.IsInitialised Then _cfg.Fields.ProjectQuality_ReportGrid.Initialise()
                        If (Not _cfg.IsInitialised) OrElse
                            _cfg.Fields.ProjectQuality_ReportGrid.IsDirty OrElse
                            Not ProjectQuality_ReportGrid_DATA.IsValid Then
                            _cfg.DataBinder.Refresh_ProjectQuality_ReportGrid()
                            _cfg.Fields.ProjectQuality_ReportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Write
                            Exit Sub
                        End If
                    Else
                        'Need to clear the grid if datasource is invalid because the user may modify the grid settings
                        'during runtime via the Advanced Filter screen.  This is fine for other tabs (they don't have
                        'settings other than default) but for this tab, we need to stop the user accessing the control
                        'if the datasource is invalid.
                        _cfg.Fields.ProjectQuality_ReportGrid.Clear()
                        ' Hidden keeps the user away from the cleared grid until the report tab
                        ' filters are valid again; the next valid reload sets the dependency
                        ' permission back to Write.
                        _cfg.Fields.ProjectQuality_ReportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only the edit button name is handled; any other name falls through the Select Case and
        ''' does nothing, and a row whose CompletedByUID is Nothing opens nothing.
        ''' </summary>
        Public Sub ProjectQuality_ByAssessorGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "PROJECTQUALITY_BYASSESSORGRID_EDITPROJECTQUALITY_ASSESSORPERFORMANCEBUTTON"
                        ' Opens a screen of the same Configuration type as _cfg directly on the
                        ' report tab, carrying the current date range and the row's assessor ID in
                        ' the spawn parameters; the final False is passed to OpenScreen unchanged.
                        If row.Value(Fields.ProjectQuality_ByAssessorGrid_Columns.CompletedByUID) IsNot Nothing Then
                            'Open report tab for the selected assessor
                            App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With
                                {
                                    .DateFrom = CType(_cfg.Fields.DateFromFilterDatePicker, DateTimePicker).Value,
                                    .DateTo = CType(_cfg.Fields.DateToFilterDatePicker, DateTimePicker).Value,
                                    .IsProjectQuality_ReportTab = True,
                                    .ProjectQuality_Report_CompletedByUID = DirectCast(row.Value(Fields.ProjectQuality_ByAssessorGrid_Columns.CompletedByUID), Integer?)
                                }, False)
                        End If
                End Select
            End With
        End Sub

        Public Sub ProjectQuality_ReportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON"
                        ' Guarded on the row's ProjectQualityID; the Project details screen is
                        ' then opened for the row's ProjectID, which is passed as a nullable
                        ' Integer.
                        If row.Value(Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID) IsNot Nothing Then
                            'Edit Project
                            App.MainForm.OpenScreen(GetType(Screens.Project.Details.Configuration), New Screens.Project.Details.SpawnParameters With
                                {
                                    .ProjectID = DirectCast(row.Value(Fields.ProjectQuality_ReportGrid_Columns.ProjectID), Integer?)
                                }, False)
                        End If
                End Select
            End With
        End Sub

#Region "Row double-click"
        ''' <summary>
        ''' Double-click mirrors the edit button: it fires when the button has Write permission, or
        ''' Read permission on a button that is neither a data action nor modal. For example, Read
        ''' on a non-modal navigation button still opens the report tab, while Hidden never does.
        ''' </summary>
        Friend Sub ProjectQuality_ByAssessorGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.ProjectQuality_ByAssessorGrid_Columns.EditProjectQuality_AssessorPerformanceButton.ControlPermissions.CurrentPermissionType = PermissionType.Write OrElse
                    (Fields.ProjectQuality_ByAssessorGrid_Columns.EditProjectQuality_AssessorPerformanceButton.ControlPermissions.CurrentPermissionType = PermissionType.Read AndAlso
                     Not Fields.ProjectQuality_ByAssessorGrid_Columns.EditProjectQuality_AssessorPerformanceButton.IsDataAction AndAlso
                     Not Fields.ProjectQuality_ByAssessorGrid_Columns.EditProjectQuality_AssessorPerformanceButton.ControlPermissions.IsModal) Then
                    ProjectQuality_ByAssessorGrid_ButtonClick(sender, "PROJECTQUALITY_BYASSESSORGRID_EDITPROJECTQUALITY_ASSESSORPERFORMANCEBUTTON", row)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same permission rule as the by-assessor double-click, applied to the project edit button
        ''' so double-click can never do more than the button itself allows.
        ''' </summary>
        Friend Sub ProjectQuality_ReportGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.ProjectQuality_ReportGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Write OrElse
                    (Fields.ProjectQuality_ReportGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Read AndAlso
                     Not Fields.ProjectQuality_ReportGrid_Columns.EditProjectButton.IsDataAction AndAlso
                     Not Fields.ProjectQuality_ReportGrid_Columns.EditProjectButton.ControlPermissions.IsModal) Then
                    ProjectQuality_ReportGrid_ButtonClick(sender, "PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON", row)
                End If
            End With
        End Sub
#End Region
#End Region

#Region "Filter Panel"
        ''' <summary>
        ''' Validates before touching any state: with From after To the user sees the error list and
        ''' caches and flags stay as they were. Equal dates pass because only a strictly later From
        ''' is rejected, and an empty picker makes the nullable comparison yield Nothing, which the
        ''' If treats as False.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim errors As New List(Of String)

                'Check dates
                If CType(.DateFromFilterDatePicker, DateTimePicker).Value > CType(.DateToFilterDatePicker, DateTimePicker).Value Then
                    errors.Add("'Project Completed Date From' cannot be after 'Project Completed Date To'")
                End If

                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(ControlChars.CrLf, errors), False)
                    Exit Sub
                End If

                'Clear cache
                ProjectQuality_ByAssessorGrid_DATA.CacheItem = Nothing
                ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

                'Business logic
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Returns the screen to a blank filter: drops both caches, replaces SpawnParameters with a
        ''' new default instance so any range or assessor the screen was opened with is discarded,
        ''' empties both pickers and the assessor combo, and clears IsFilterButtonClicked before
        ''' refreshing.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Clear cache
                ProjectQuality_ByAssessorGrid_DATA.CacheItem = Nothing
                ProjectQuality_ReportGrid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters

                'Clear filters
                CType(.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
                CType(.DateToFilterDatePicker, DateTimePicker).Value = Nothing
                .ProjectQuality_Report_CompletedByUIDFilterComboBox.SelectedValue = Nothing

                'Business logic
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub
#End Region

#Region "Collapse/Expand Filter Panel"
        ''' <summary>
        ''' Focus is moved to the first child of the content panel, cast to TableLayoutPanel; this
        ''' requires that panel to hold at least one control, since Item(0) on an empty collection
        ''' throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            'Focus will be retained if clicking on the collapse button;
            'In order to enable keyboard navigation, override the reset of focus here
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)
        End Sub

        ''' <summary>
        ''' Expand mirrors collapse but sends focus to the first filter control, so keyboard users
        ''' land where they can edit the range.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub
#End Region

#Region "Filter Controls"
        ''' <summary>
        ''' Enables the Filter button only while the binder reports all filters valid, then drops
        ''' both caches. Once the screen is initialised, a date change also hides the results panel
        ''' and clears IsFilterButtonClicked, so old results are never shown beside a new range
        ''' until Filter is pressed again.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    ProjectQuality_ByAssessorGrid_DATA.CacheItem = Nothing
                    ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'Hide results if filter changed after initialised
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Runs last so the state and export-button permissions are rebuilt from the
                    ' caches just emptied above.
                    RefreshState()
                End With
            Catch filterEx As ScreenDataException
                _cfg.SetAbortAndClose(filterEx, filterEx.Message, filterEx.ParameterText, filterEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Identical to the From handler; both must stay in step because either end of the range
        ''' invalidates the same cached results and the same Filter button permission.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    ProjectQuality_ByAssessorGrid_DATA.CacheItem = Nothing
                    ProjectQuality_ReportGrid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'Hide results if filter changed after initialised
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With
            Catch filterEx As ScreenDataException
                _cfg.SetAbortAndClose(filterEx, filterEx.Message, filterEx.ParameterText, filterEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Only the report tab depends on the assessor filter, so only its cache is dropped and the
        ''' by-assessor grid keeps its data. While the tally is raised, any report-tab refresh sees
        ''' pending events and skips, leaving the explicit refresh call below to do the reload once;
        ''' unlike the date handlers, RefreshState is not called here.
        ''' </summary>
        Public Sub ProjectQuality_Report_CompletedByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.TabFilterEventTally.Increment()
                    ProjectQuality_ReportGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()
                    _cfg.BusinessLogic.RefreshGrids_ProjectQuality_ReportTab(sender, e)
                End With
            Catch filterEx As ScreenDataException
                _cfg.SetAbortAndClose(filterEx, filterEx.Message, filterEx.ParameterText, filterEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "ProjectQuality_Report_CompletedByUIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "ProjectQuality_Report_CompletedByUIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs when focus leaves the From picker: a date outside the picker's MinValue to MaxValue
        ''' bounds shows a message and is cleared to Nothing. Bounds are inclusive, so a date equal
        ''' to either is kept, and the second check re-reads Value so a date already cleared is not
        ''' checked again.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Validate minimum date
                If CType(.DateFromFilterDatePicker, DateTimePicker).Value IsNot Nothing Then
                    If CType(.DateFromFilterDatePicker, DateTimePicker).Value < CType(.DateFromFilterDatePicker, DateTimePicker).MinValue Then
                        MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be before {CType(.DateFromFilterDatePicker, DateTimePicker).MinValue:dd MMM yyyy}", False)
                        CType(.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
                    End If
                End If
                'Validate maximum date
                If CType(.DateFromFilterDatePicker, DateTimePicker).Value IsNot Nothing Then
                    If CType(.DateFromFilterDatePicker, DateTimePicker).Value > CType(.DateFromFilterDatePicker, DateTimePicker).MaxValue Then
                        MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be after {CType(.DateFromFilterDatePicker, DateTimePicker).MaxValue:dd MMM yyyy}", False)
                        CType(.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same inclusive bounds check as the From picker, applied to the To picker with its own
        ''' MinValue and MaxValue.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Validate minimum date
                If CType(.DateToFilterDatePicker, DateTimePicker).Value IsNot Nothing Then
                    If CType(.DateToFilterDatePicker, DateTimePicker).Value < CType(.DateToFilterDatePicker, DateTimePicker).MinValue Then
                        MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be before {CType(.DateToFilterDatePicker, DateTimePicker).MinValue:dd MMM yyyy}", False)
                        CType(.DateToFilterDatePicker, DateTimePicker).Value = Nothing
                    End If
                End If
                'Validate maximum date
                If CType(.DateToFilterDatePicker, DateTimePicker).Value IsNot Nothing Then
                    If CType(.DateToFilterDatePicker, DateTimePicker).Value > CType(.DateToFilterDatePicker, DateTimePicker).MaxValue Then
                        MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be after {CType(.DateToFilterDatePicker, DateTimePicker).MaxValue:dd MMM yyyy}", False)
                        CType(.DateToFilterDatePicker, DateTimePicker).Value = Nothing
                    End If
                End If
            End With
        End Sub
#End Region

#End Region

#Region " Boilerplate - do not amend "

        ''' <summary>
        ''' Replaced only by RefreshState, so CurrentState reflects the caches as of the last state
        ''' refresh, not their live contents.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Assigned once in the constructor and read by every handler; all screen fields, flags and
        ''' the data binder are reached through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' State is built from a single flag that is True only when both grid caches are Nothing;
        ''' for example, a cached by-assessor grid with an empty report cache gives False.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(ProjectQuality_ByAssessorGrid_DATA.CacheItem Is Nothing AndAlso
                                 ProjectQuality_ReportGrid_DATA.CacheItem Is Nothing)
            End With
        End Function

        ''' <summary>
        ''' Skipped entirely during a tab filter refresh. Otherwise permissions on both tabs and
        ''' both export buttons are reset, the state layer is set, and only then does
        ''' ApplyPermissionType push the combined result to the controls; applying before the reset
        ''' or state step would leave the previous permissions showing.
        ''' </summary>
        Public Sub RefreshState()
            Try
                If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

                With _cfg.Fields
                    'Get the current state
                    _currentState = GetState()

                    'Reset permissions
                    .ProjectQuality_ByAssessorTab.ControlPermissions.ResetState()
                    .ProjectQuality_ReportTab.ControlPermissions.ResetState()
                    .ExportProjectQuality_ByAssessorButton.ControlPermissions.ResetState()
                    .ExportProjectQuality_AssessorBreakdownButton.ControlPermissions.ResetState()

                    'Then amend based on the current state
                    If _currentState.HasInvalidGrid Then .ExportProjectQuality_ByAssessorButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.HasInvalidGrid Then .ExportProjectQuality_AssessorBreakdownButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    'Apply permissions
                    .ExportProjectQuality_ByAssessorButton.ControlPermissions.ApplyPermissionType()
                    .ExportProjectQuality_AssessorBreakdownButton.ControlPermissions.ApplyPermissionType()
                    .ProjectQuality_ByAssessorTab.ControlPermissions.ApplyPermissionType()
                    .ProjectQuality_ReportTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                ' Handles its own errors, so a failure here aborts the screen through this
                ' method's Finally rather than surfacing in the date handlers that call it.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_AssessorPerformance\ProjectQuality_AssessorPerformance.Details\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

    End Class

End Namespace
