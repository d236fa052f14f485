Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Reports.Project_DIRKPIPerformanceByTeamMember.Excel
Imports TELRAREL.Common.Reports.Project_DIRKPIPerformanceByTeamMemberSummary.Excel
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Project_DIRKPIPerformanceByTeamMember.Details
Imports TELRAREL.Main.Screens.Project.Details
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Namespace Project_DIRKPIPerformanceByTeamMember.Details


    ''' <summary>
    ''' Event handlers for this screen: filter changes, the Filter and Clear buttons, grid buttons
    ''' and double-clicks, Excel exports, and the permission state of the tabs and export buttons.
    ''' Most handlers hand failures to SetAbortAndClose and then close the screen through
    ''' ScreenCriticalError.
    ''' </summary>
    Public Class BusinessLogic


        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written through its backing field _currentState in RefreshState. Visual Basic names an
        ''' auto-property's field _CurrentState, and names are case-insensitive. It stays Nothing
        ''' until RefreshState first runs past its early exit.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        ''' <summary>
        ''' The default constructor.
        ''' </summary>
        ''' <param name="config"></param>
        ''' <remarks></remarks>
        Public Sub New(config As Configuration)
            ' Every handler reads _cfg without a check, so config must not be Nothing.
            _cfg = config
        End Sub

        Friend Sub TabChanged(sender As Object, e As EventArgs)
            ' Every tab change refreshes the whole screen configuration, not only the tab being
            ' shown.
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Handles a click event from the ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' CacheItemException shows its own user message. It must stay above the general
                ' catch, because every exception derives from Exception and a clause placed
                ' earlier would take it first.
                Try
                    ' The report is built from the current filter controls, not from the grid
                    ' rows. IsChecked.Value needs both check boxes to hold a value; a null would
                    ' throw and reach the general catch.
                    Dim excel As New ReportHelper(New TELRAREL.Common.Reports.Project_DIRKPIPerformanceByTeamMemberSummary.Excel.Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .TeamRoleIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue, .HasNoParentProjectFilterCheckBox.IsChecked.Value, .IsTeamMemberActiveFilterCheckBox.IsChecked.Value))
                    ' A False return means the helper reported its own failure. Its message is
                    ' shown but not logged, unlike the exceptions below.
                    If Not excel.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(excel.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}" & ex.Message)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Handles a click event from the ExportProject_DIRKPIPerformanceByTeamMemberButton.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ExportProject_DIRKPIPerformanceByTeamMemberButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' Same arguments and error handling as the summary export; only the report
                    ' type differs.
                    Dim excel As New ReportHelper(New TELRAREL.Common.Reports.Project_DIRKPIPerformanceByTeamMember.Excel.Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .TeamRoleIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue, .HasNoParentProjectFilterCheckBox.IsChecked.Value, .IsTeamMemberActiveFilterCheckBox.IsChecked.Value))
                    If Not excel.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(excel.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}" & ex.Message)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Fired on a key being pressed in the form.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub KeyDown(e As KeyEventArgs)
            ' The Finally block also runs on every Exit Sub below, so each key press ends with the
            ' abort check. ScreenCriticalError is reached whenever IsAbortAndClose is set, even if
            ' it was set before this key.
            Try
                With _cfg

                    ' Set up the keyboard shortcuts 

                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    End If
                    If e.Alt = True And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If
                    If e.KeyCode = Keys.F4 Then
                        ' A filter column width of 0 means the filter panel is collapsed, so the
                        ' expand button is highlighted. Otherwise the collapse button is.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If
                    If e.Alt = True And e.KeyCode = Keys.F Then
                        ' The shortcut acts only when the button itself is Editable, so a key
                        ' cannot run a filter or clear that the user could not click.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            ' Selecting the button first moves focus off the current control,
                            ' which can raise that control's Leave handler, such as the date range
                            ' checks, before filtering starts.
                            .Fields.FilterPanelFilterButton.Select()
                            ' FilterButton_Click and ClearFilterButton_Click read neither sender
                            ' nor e, so Nothing is passed for both.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    If e.Alt = True And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when the mouse exits the Project The Date Range the Report Ran for tab.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub RefreshGrids_Project_DIRKPIPerformanceByTeamMemberSummaryTab(sender As Object, e As EventArgs)

            ' If the grid is new, it needs to be initialised before being refreshed.

            If Not _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.IsInitialised Then
                _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.Initialise()
            End If

            ' If the data needs to be refreshed. 

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.IsDirty OrElse Not Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Project_DIRKPIPerformanceByTeamMemberSummaryGrid()
                ' Set to Editable only when the grid was reloaded here.
                _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            End If

        End Sub

        ''' <summary>
        ''' Fired when the mouse exits the Project A Row for tab.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub RefreshGrids_Project_DIRKPIPerformanceByTeamMemberTab(sender As Object, e As EventArgs)

            ' While a screen-level refresh or any counted tab filter event is in progress, this
            ' returns at once. The detail grid and its dependency permission are left as they are.
            If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
                Exit Sub 'Exit because a screen level refresh forced by screen level filters is in progress
            End If

            'Normal Tab filtering because user clicked on tab
            If _cfg.DataBinder.Project_DIRKPIPerformanceByTeamMemberTabFilters_IsValid() Then
                ' If the grid is new, it needs to be initialised before being refreshed.

                If Not _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.IsInitialised Then
                    _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.Initialise()
                End If

                ' If the data needs to be refreshed. 

                If Not _cfg.IsInitialised OrElse _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.IsDirty OrElse Not Project_DIRKPIPerformanceByTeamMemberGrid_DATA.IsValid Then
                    _cfg.DataBinder.Refresh_Project_DIRKPIPerformanceByTeamMemberGrid()
                    ' The dependency permission is set to Editable only on the path that actually
                    ' reloaded the grid.
                    _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                End If
            Else
                _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.Clear()
                _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.ControlPermissions.DependencyPermissionType = PermissionType.Uneditable
            End If

        End Sub

        ''' <summary>
        ''' Handles a grid button click event from the Project_DIRKPIPerformanceByTeamMemberSummaryGrid.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="buttonName"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Public Sub Project_DIRKPIPerformanceByTeamMemberSummaryGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName

                    ' The name is compared as an exact upper-case string. The row double-click
                    ' handler passes the same literal.
                    Case "PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERSUMMARYGRID_VIEWPROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERBUTTON"

                        ' Rows without a TeamRoleID open nothing. Otherwise another instance of
                        ' this screen opens on its detail tab, with the current filters plus the
                        ' row's team member and role.
                        If Not row.Value(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamRoleID) Is Nothing Then
                            App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {
    .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value,
    .DateTo = _cfg.Fields.DateToFilterDatePicker.Value,
    .HasNoParentProject = _cfg.Fields.HasNoParentProjectFilterCheckBox.IsChecked,
    .IsProject_DIRKPIPerformanceByTeamMemberTab = True,
    .IsTeamMemberActive = _cfg.Fields.IsTeamMemberActiveFilterCheckBox.IsChecked,
    .JobTitleGroupID = _cfg.Fields.JobTitleGroupIDFilterComboBox.SelectedValue,
    .OfficeID = _cfg.Fields.OfficeIDFilterComboBox.SelectedValue,
    .TeamMemberUID = row.Value(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamMemberUID),
    .TeamRoleID = row.Value(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamRoleID),
    .WorkflowTypeID = _cfg.Fields.WorkflowTypeIDFilterComboBox.SelectedValue
}, False)
                        End If

                End Select
            End With
        End Sub

        ''' <summary>
        ''' Handles a grid button click event from the Project_DIRKPIPerformanceByTeamMemberGrid.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="buttonName"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Public Sub Project_DIRKPIPerformanceByTeamMemberGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName

                    Case "PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERGRID_EDITPROJECTBUTTON"

                        ' Rows without a ProjectID open nothing. Otherwise the project details
                        ' screen opens for that ID.
                        If Not row.Value(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ProjectID) Is Nothing Then
                            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.Details.Configuration), New TELRAREL.Main.Screens.Project.Details.SpawnParameters With {.ProjectID = row.Value(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ProjectID)}, False)
                        End If

                End Select
            End With
        End Sub

        ''' <summary>
        ''' Fired when the row is being double clicked.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub Project_DIRKPIPerformanceByTeamMemberSummaryGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields

                ' Determine whether the user sees a modal screen for an editable grid row, or whether just select and fire the default data action event for the readonly grid row.

                If Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ViewProject_DIRKPIPerformanceByTeamMemberButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse
                        (Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ViewProject_DIRKPIPerformanceByTeamMemberButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ViewProject_DIRKPIPerformanceByTeamMemberButton.IsDataAction AndAlso Not Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ViewProject_DIRKPIPerformanceByTeamMemberButton.ControlPermissions.IsModal) Then
                    ' This literal must match the Case string in the button handler exactly, or
                    ' the double-click silently does nothing.
                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_ButtonClick(sender, "PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERSUMMARYGRID_VIEWPROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERBUTTON", row)
                End If

            End With
        End Sub

        ''' <summary>
        ''' Fired when the row is being double clicked.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub Project_DIRKPIPerformanceByTeamMemberGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields

                ' Determine whether the user sees a modal screen for an editable grid row, or whether just select and fire the default data action event for the readonly grid row.

                If Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse
                        (Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.EditProjectButton.IsDataAction AndAlso Not Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.EditProjectButton.ControlPermissions.IsModal) Then
                    ' This literal must match the Case string in the button handler exactly, or
                    ' the double-click silently does nothing.
                    Project_DIRKPIPerformanceByTeamMemberGrid_ButtonClick(sender, "PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERGRID_EDITPROJECTBUTTON", row)
                End If

            End With
        End Sub

        ''' <summary>
        ''' Handles a click event from the FilterButton.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Confirm valid filters.

                Dim errorMessageList As List(Of String) = New List(Of String)
                ' Visual Basic gives And and AndAlso the same precedence, so this reads
                ' (From.HasValue And To.HasValue) AndAlso From > To. The comparison runs only when
                ' both dates are set. An open-ended range passes, and so do equal dates. From 10
                ' Mar with To 1 Mar is rejected, while From 1 Mar with To 1 Mar is accepted.
                If .DateFromFilterDatePicker.Value.HasValue And .DateToFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then errorMessageList.Add("'Project Completed Date From' cannot be after 'Project Completed Date To'")
                ' On any error this returns before the caches are cleared or the flag is set, so
                ' nothing is refreshed.
                If errorMessageList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessageList))
                    Exit Sub
                End If

                ' Invalidate the caches so they refresh on the next call to retrieve data.

                Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                ' Turn filtering on.

                _cfg.IsFilterButtonClicked = True

                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' Handles a click event from the ClearFilterButton.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Invalidate the caches so they refresh on the next call to retrieve data.

                Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                ' Reset the SpawnParameters

                _cfg.SpawnParameters = New SpawnParameters

                ' Reset the filters.

                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing
                .TeamRoleIDFilterComboBox.SelectedValue = Nothing
                .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                .JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
                .ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
                .OfficeIDFilterComboBox.SelectedValue = Nothing
                .WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
                ' Both check boxes reset to True, not Nothing; the exports read IsChecked.Value,
                ' which needs a value.
                .HasNoParentProjectFilterCheckBox.IsChecked = True
                .IsTeamMemberActiveFilterCheckBox.IsChecked = True
                ' Clear also resets the detail tab's status filter, which the Filter button leaves
                ' alone.
                .Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.SelectedValue = Nothing

                ' Turn filtering off.

                _cfg.IsFilterButtonClicked = False

                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        '''  Handles a click event from the CollapseFilterButton.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            ' Toggle the screen contents visibility.

            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' Select the first control on the screen content panel.

            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)

        End Sub

        ''' <summary>
        '''  Handles a click event from the ExpandFilterButton.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            ' Toggle the screen contents visibility.

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            ' Select the first control on the screen filter panel.

            _cfg.SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into DateFromFilterDatePicker.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The Filter button's modal permission follows Filters_IsValid on every
                    ' change, so it is disabled while the combined filters are invalid.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into DateToFilterDatePicker.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into TeamRoleIDFilterComboBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub TeamRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into TeamMemberUIDFilterComboBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into JobTitleGroupIDFilterComboBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub JobTitleGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into ParentUserGroupIDFilterComboBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ParentUserGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into OfficeIDFilterComboBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub OfficeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into WorkflowTypeIDFilterComboBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub WorkflowTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into HasNoParentProjectFilterCheckBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub HasNoParentProjectFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into IsTeamMemberActiveFilterCheckBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub IsTeamMemberActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps, in the same order, as the date-from handler.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Uneditable
                    End If

                    ' Invalidate the caches so they refresh on the next call to retrieve data.

                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing

                    ' Turn filtering off.

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Set to controls readonly/editable depending on validation.

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fired when a new value/text is entered into Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Invalidate the cache so that it refreshes on the next call to retrieve data.

                    _cfg.TabFilterEventTally.Increment()
                    ' Only the detail grid cache is cleared here. The summary cache and
                    ' IsFilterButtonClicked are left as they are. If the summary cache is still
                    ' filled, the argument GetState builds stays False after this change.
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()

                    ' Refresh the grids.

                    _cfg.BusinessLogic.RefreshGrids_Project_DIRKPIPerformanceByTeamMemberTab(sender, e)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Ensure the value is within min/max.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' A value below MinValue is reported and cleared. Once cleared, the MaxValue check
                ' below is skipped because HasValue is then False.
                If (.DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue) Then
                    MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd MMM yyyy}")
                    .DateFromFilterDatePicker.Value = Nothing
                End If
                ' The range is checked only when focus leaves the control. The Filter button
                ' checks order, not range.
                If (.DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue) Then
                    MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd MMM yyyy}")
                    .DateFromFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Ensure the value is within min/max.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Same rules as the date-from check: out-of-range values are reported and cleared,
                ' and at most one message shows.
                If (.DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue) Then
                    MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd MMM yyyy}")
                    .DateToFilterDatePicker.Value = Nothing
                End If
                If (.DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue) Then
                    MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd MMM yyyy}")
                    .DateToFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Configures the state object.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Function GetState() As State
            With _cfg.Fields
                ' The state is built from one condition: both grid caches are Nothing. Clearing
                ' one cache alone, as the status filter does, leaves it False. Every screen-level
                ' filter change clears both, which makes it True.
                Return New State(Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem Is Nothing AndAlso Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem Is Nothing)
            End With
        End Function

        ''' <summary>
        ''' Refresh the controls and labels collection state and set readonly/editable permission types.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RefreshState()
            Try
                ' During a screen-level refresh the state is not recomputed, so CurrentState and
                ' every permission below keep their earlier values.
                If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub 'Exit because a screen level refresh forced by screen level filters is in progress
                With _cfg.Fields

                    ' Record the screen's state.

                    _currentState = GetState()

                    ' Set all tab and button permissions for this current state to the base permission.

                    .Project_DIRKPIPerformanceByTeamMemberSummaryTab.ControlPermissions.ResetState()
                    .Project_DIRKPIPerformanceByTeamMemberTab.ControlPermissions.ResetState()
                    .ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton.ControlPermissions.ResetState()
                    .ExportProject_DIRKPIPerformanceByTeamMemberButton.ControlPermissions.ResetState()

                    ' Modify the permissions according to the state of the screen.
                    ' (Remember "modal" permission types are the highest level of security and must be checked first using the ApplyPermissionType()).

                    ' Set all the readonly/disabled/editable permissions.

                    If _currentState.HasInvalidGrid Then .ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Uneditable
                    If _currentState.HasInvalidGrid Then .ExportProject_DIRKPIPerformanceByTeamMemberButton.ControlPermissions.StatePermissionType = PermissionType.Uneditable

                    ' Now apply the security permissions on top of the screen permissions.

                    .ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton.ControlPermissions.ApplyPermissionType()
                    .ExportProject_DIRKPIPerformanceByTeamMemberButton.ControlPermissions.ApplyPermissionType()

                    ' The tabs get no state permission of their own here. They are only reset and
                    ' then given their security permissions.
                    .Project_DIRKPIPerformanceByTeamMemberSummaryTab.ControlPermissions.ApplyPermissionType()
                    .Project_DIRKPIPerformanceByTeamMemberTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

    End Class

End Namespace
