' Handles user actions for a multi-tab project efficiency screen: shared filter-panel controls,
' per-tab filter combos, four result grids, four Excel export buttons and keyboard shortcuts.
' Every handler reaches controls and screen services through the Configuration given to the
' constructor. The unqualified *_DATA and *_FILTER_DATA holders carry grid data and combo lists
' between calls. Changing a filter-panel control clears all four grid caches, hides the content
' panel and disables the exports until the Filter button sets IsFilterButtonClicked and calls
' _cfg.Refresh. Per-tab filters clear one grid's cache and refresh that grid at once, using
' TabFilterEventTally so nested change events lead to a single reload.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures

Namespace ProjectEfficiency.Details

  ''' <summary>
  ''' Holds no data of its own apart from the last computed State. Each method works on controls and
  ''' flags owned by the Configuration passed in, so one instance is tied to one open screen.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Supplies the controls (Fields), data binder, event tally, abort flags and Refresh for every
    ''' method here. It is set once in the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds the State last built by RefreshState. It is written through its backing field, and as
    ''' a reference type it stays Nothing until RefreshState has run once past its early exit.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

    ''' <summary>
    ''' Only stores the configuration. Nothing is loaded here, so the grids and combos get their
    ''' content from later Refresh calls and filter events.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' A tab switch re-runs the screen's Refresh, so the newly shown tab can reload its grid when
    ''' its cache was cleared while another tab was active.
    ''' </summary>
    Friend Sub TabChanged(sender As System.Object, e As System.EventArgs)
      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Exports the team-member view to Excel. Errors are reported in a message box and the screen
    ''' stays open, unlike the filter handlers, which abort and close the screen on failure.
    ''' </summary>
    Public Sub ExportProjectEfficiency_ByTeamMemberButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Try

          ' The report receives the nine shared filter-panel values in a fixed positional order:
          ' dates, both completion flags, team member, location, service line, office and the
          ' active-member flag. The per-tab filters for job title group and parent user group are
          ' not passed.
          Dim helper = New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.ProjectEfficiency_ByTeamMember.Excel.Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value,
                                                                               .IsCompleteFilterCheckBox.IsChecked.Value, .IsNotCompleteFilterCheckBox.IsChecked.Value,
                                                                               .TeamMemberUIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue,
                                                                               .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue,
                                                                               .IsTeamMemberActiveFilterCheckBox.IsChecked.Value))
          ' OpenAsExcel reports failure through its return value rather than by throwing, so
          ' ErrorMessage has to be read and shown here. When it returns True nothing more happens.
          If helper.OpenAsExcel() = False Then
            MessageBoxHelper.ShowOK(helper.ErrorMessage)
          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException
          ' A CacheItemException carries its own user-facing text, so that text is shown in place
          ' of the generic message. The exception is still logged first.
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)
          Exit Sub

        Catch ex As Exception
          ' Any other failure, including one raised while the report object is being built, is
          ' logged and shown with its raw message under a fixed heading.
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbNewLine}{vbNewLine}{ex.Message}")
          Exit Sub
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Follows the same flow as the team-member export but builds the by-client report. The
    ''' argument order and error handling must stay the same as the other three exports.
    ''' </summary>
    Public Sub ExportProjectEfficiency_ByClientButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Try

          ' Receives only the shared panel filters. The client, job-title-group and
          ' parent-user-group combos on the by-client tab are not part of the export arguments.
          Dim helper = New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.ProjectEfficiency_ByClient.Excel.Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value,
                                                                               .IsCompleteFilterCheckBox.IsChecked.Value, .IsNotCompleteFilterCheckBox.IsChecked.Value,
                                                                               .TeamMemberUIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue,
                                                                               .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue,
                                                                               .IsTeamMemberActiveFilterCheckBox.IsChecked.Value))
          If helper.OpenAsExcel() = False Then
            MessageBoxHelper.ShowOK(helper.ErrorMessage)
          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)
          Exit Sub

        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbNewLine}{vbNewLine}{ex.Message}")
          Exit Sub
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Follows the same flow as the other exports, for the by-project report.
    ''' </summary>
    Public Sub ExportProjectEfficiency_ByProjectButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Try

          ' The by-project tab's client and project combos are not passed. The report is built
          ' from the same nine shared panel values as the others.
          Dim helper = New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.ProjectEfficiency_ByProject.Excel.Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value,
                                                                               .IsCompleteFilterCheckBox.IsChecked.Value, .IsNotCompleteFilterCheckBox.IsChecked.Value,
                                                                               .TeamMemberUIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue,
                                                                               .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue,
                                                                               .IsTeamMemberActiveFilterCheckBox.IsChecked.Value))
          If helper.OpenAsExcel() = False Then
            MessageBoxHelper.ShowOK(helper.ErrorMessage)
          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)
          Exit Sub

        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbNewLine}{vbNewLine}{ex.Message}")
          Exit Sub
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Exports the detail grid's report type using the same shared filter arguments as the other
    ''' three exports.
    ''' </summary>
    Public Sub ExportProjectEfficiencyButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Try

          ' The client, project and team-role combos of this tab are not passed to the report.
          ' Only the shared panel values reach it.
          Dim helper = New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.ProjectEfficiency.Excel.Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value,
                                                                               .IsCompleteFilterCheckBox.IsChecked.Value, .IsNotCompleteFilterCheckBox.IsChecked.Value,
                                                                               .TeamMemberUIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue,
                                                                               .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue,
                                                                               .IsTeamMemberActiveFilterCheckBox.IsChecked.Value))
          If helper.OpenAsExcel() = False Then
            MessageBoxHelper.ShowOK(helper.ErrorMessage)
          End If

        Catch ex As TELRAREL.Common.Structures.CacheItemException
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)
          Exit Sub

        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbNewLine}{vbNewLine}{ex.Message}")
          Exit Sub
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Maps shortcut keys for this screen. Select Case True tests each Boolean case in order and
    ''' runs only the first one that matches. Any exception sets the abort flag, and the Finally
    ''' block then raises the critical-error path.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg

          Select Case True
            Case e.KeyCode = Keys.F11
            Case e.Alt And e.KeyCode = Keys.C
              ' NOTE: DO NOT EVEN GO NEAR _cfg.SetNewAbortAndClose for the Alt+C as it interferes with the Main 
              '       MDIForm FormClosing; and changing the DialogResult.Cancel from Continue to Abort
            Case e.KeyCode = Keys.F4
              ' Reads the width of the layout column that hosts the expanded filter panel from the
              ' main form's dock. A width of 0 is treated as collapsed.
              Dim columnWidth As Single = App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width
              ' With width 0 the expand button is highlighted; with any other width, for example
              ' 250, the collapse button is highlighted. F4 therefore points the user at whichever
              ' toggle applies to the current layout.
              If columnWidth = 0 Then
                _cfg.Fields.FilterPanelExpandButton.Highlight()
              Else
                _cfg.Fields.FilterPanelCollapseButton.Highlight()
              End If

            Case e.Alt And e.KeyCode = Keys.F
              ' Alt+F acts only when the Filter button's current permission is Allowed. A disabled
              ' or hidden button cannot be triggered from the keyboard.
              If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then
                .Fields.FilterPanelFilterButton.Select()
                ' FilterButton_Click ignores its sender and e, so passing Nothing is enough.
                ' Selecting the button first moves focus to it, as a click would.
                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
              End If

            Case e.Alt And e.KeyCode = Keys.L
              ' Alt+L follows the same permission rule for the Clear button before clearing all
              ' filters.
              If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then
                .Fields.FilterPanelClearButton.Select()
                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
              End If
          End Select

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        ' ScreenDataException carries parameter text and a user message, so the richer
        ' SetAbortAndClose overload is used for it.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        ' Any other exception uses the plain overload. Both catch paths only set the abort state;
        ' the Finally block acts on it.
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        ' Runs on every exit, including a normal one. The critical-error screen appears only when
        ' one of the catches, or earlier code, has set IsAbortAndClose.
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#Region "Refresh Grids"

    ''' <summary>
    ''' Reloads the team-member grid when its tab needs data. The other three RefreshGrids methods
    ''' follow the same rules for their own grids.
    ''' </summary>
    Public Sub RefreshGrids_ProjectEfficiency_ByTeamMemberTab(sender As System.Object, e As System.EventArgs)
      ' Skips the refresh during a screen-wide tab filter refresh, so per-control events raised
      ' inside that refresh do not each reload the grid.
      If _cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub
      ' Skips while a tab filter handler is still running. A nested SelectedValueChanged sees the
      ' tally raised and returns, and the outer handler refreshes once after it decrements.
      If _cfg.TabFilterEventTally.HasEvents = True Then Exit Sub

      ' Invalid tab filters lead to the Else branch, which clears and disables the grid instead of
      ' querying with them.
      If _cfg.DataBinder.ProjectEfficiency_ByTeamMemberTabFilters_IsValid = True Then
        ' The grid is initialised lazily, on the first refresh that finds valid filters.
        If _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.IsInitialised = False Then _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.Initialise()
        ' A reload happens when the screen has not finished initialising, the grid is flagged
        ' dirty, or the cached data is no longer valid. With all three false, for example when
        ' returning to a tab with unchanged filters, the existing rows are kept.
        If Not _cfg.IsInitialised _
        OrElse _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.IsDirty _
        OrElse Not ProjectEfficiency_ByTeamMemberGrid_DATA.IsValid Then

          ' The data binder performs the query and fills the grid. The permission below is set
          ' only after the fill returns without throwing.
          _cfg.DataBinder.Refresh_ProjectEfficiency_ByTeamMemberGrid()

          ' The dependency permission is set only on a reload. When no reload is needed, the
          ' permission from the previous refresh stays in place.
          _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
        End If

      Else
        ' An empty, disabled grid shows that the tab's filters must be corrected before any rows
        ' are shown.
        _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.Clear()
        _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
      End If

    End Sub

    ''' <summary>
    ''' Applies the same refresh rules to the by-client grid, gated by the by-client tab's own
    ''' filter validity.
    ''' </summary>
    Public Sub RefreshGrids_ProjectEfficiency_ByClientTab(sender As System.Object, e As System.EventArgs)
      If _cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub
      If _cfg.TabFilterEventTally.HasEvents = True Then Exit Sub

      If _cfg.DataBinder.ProjectEfficiency_ByClientTabFilters_IsValid = True Then
        If _cfg.Fields.ProjectEfficiency_ByClientGrid.IsInitialised = False Then _cfg.Fields.ProjectEfficiency_ByClientGrid.Initialise()
        If Not _cfg.IsInitialised _
        OrElse _cfg.Fields.ProjectEfficiency_ByClientGrid.IsDirty _
        OrElse Not ProjectEfficiency_ByClientGrid_DATA.IsValid Then

          _cfg.DataBinder.Refresh_ProjectEfficiency_ByClientGrid()

          _cfg.Fields.ProjectEfficiency_ByClientGrid.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
        End If

      Else
        _cfg.Fields.ProjectEfficiency_ByClientGrid.Clear()
        _cfg.Fields.ProjectEfficiency_ByClientGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
      End If

    End Sub

    ''' <summary>
    ''' Applies the same refresh rules to the by-project grid.
    ''' </summary>
    Public Sub RefreshGrids_ProjectEfficiency_ByProjectTab(sender As System.Object, e As System.EventArgs)
      If _cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub
      If _cfg.TabFilterEventTally.HasEvents = True Then Exit Sub

      If _cfg.DataBinder.ProjectEfficiency_ByProjectTabFilters_IsValid = True Then
        If _cfg.Fields.ProjectEfficiency_ByProjectGrid.IsInitialised = False Then _cfg.Fields.ProjectEfficiency_ByProjectGrid.Initialise()
        If Not _cfg.IsInitialised _
        OrElse _cfg.Fields.ProjectEfficiency_ByProjectGrid.IsDirty _
        OrElse Not ProjectEfficiency_ByProjectGrid_DATA.IsValid Then

          _cfg.DataBinder.Refresh_ProjectEfficiency_ByProjectGrid()

          _cfg.Fields.ProjectEfficiency_ByProjectGrid.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
        End If

      Else
        _cfg.Fields.ProjectEfficiency_ByProjectGrid.Clear()
        _cfg.Fields.ProjectEfficiency_ByProjectGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
      End If

    End Sub

    ''' <summary>
    ''' Applies the same refresh rules to the detail grid.
    ''' </summary>
    Public Sub RefreshGrids_ProjectEfficiencyTab(sender As System.Object, e As System.EventArgs)
      If _cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub
      If _cfg.TabFilterEventTally.HasEvents = True Then Exit Sub

      If _cfg.DataBinder.ProjectEfficiencyTabFilters_IsValid = True Then
        If _cfg.Fields.ProjectEfficiencyGrid.IsInitialised = False Then _cfg.Fields.ProjectEfficiencyGrid.Initialise()
        If Not _cfg.IsInitialised _
        OrElse _cfg.Fields.ProjectEfficiencyGrid.IsDirty _
        OrElse Not ProjectEfficiencyGrid_DATA.IsValid Then

          _cfg.DataBinder.Refresh_ProjectEfficiencyGrid()

          _cfg.Fields.ProjectEfficiencyGrid.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
        End If

      Else
        _cfg.Fields.ProjectEfficiencyGrid.Clear()
        _cfg.Fields.ProjectEfficiencyGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
      End If

    End Sub

#End Region

#Region "Grid Button Click"

    ''' <summary>
    ''' Drills down from a team-member row by opening a new instance of this same screen on the
    ''' by-client tab. The current screen stays open because the third argument is False.
    ''' </summary>
    Public Sub ProjectEfficiency_ByTeamMemberGrid_ButtonClick(sender As System.Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "PROJECTEFFICIENCY_BYTEAMMEMBERGRID_EDITPROJECTEFFICIENCYBUTTON"
            ' Rows without a TeamMemberUID are ignored, since the drill-down needs that key.
            If row.Value(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID) Is Nothing Then Exit Sub

            ' The shared panel filters are copied into the new screen's spawn parameters, and the
            ' row's team member replaces the panel selection. IsComplete and IsTeamMemberActive
            ' are not among the copied values.
            Dim parameters As New SpawnParameters With
              {
                .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value,
                .DateTo = _cfg.Fields.DateToFilterDatePicker.Value,
                .IsNotComplete = _cfg.Fields.IsNotCompleteFilterCheckBox.IsChecked,
                .IsProjectEfficiency_ByClientTab = True,
                .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
                .OfficeID = _cfg.Fields.OfficeIDFilterComboBox.SelectedValue,
                .OfficeID_ServiceLineID = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
                .TeamMemberUID = row.Value(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID)
              }
            ' Passing GetType(Configuration) means the spawned screen is another Project
            ' Efficiency Details screen. It reads these parameters to pick its tab and preset its
            ' filters.
            App.MainForm.OpenScreen(GetType(Configuration), parameters, False)

        End Select
      End With
    End Sub

    ''' <summary>
    ''' Drills down from a client row to a new instance of this screen on the by-project tab.
    ''' </summary>
    Public Sub ProjectEfficiency_ByClientGrid_ButtonClick(sender As System.Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "PROJECTEFFICIENCY_BYCLIENTGRID_EDITPROJECTEFFICIENCYBUTTON"
            ' Rows without a ClientID are skipped.
            If row.Value(Fields.ProjectEfficiency_ByClientGrid_Columns.ClientID) Is Nothing Then Exit Sub

            ' The row's ClientID goes into the by-project tab's client filter, and the row's
            ' TeamMemberUID replaces the panel's team-member value. The shared panel filters are
            ' copied as in the team-member drill-down.
            Dim parameters As New SpawnParameters With
              {
                .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value,
                .DateTo = _cfg.Fields.DateToFilterDatePicker.Value,
                .IsNotComplete = _cfg.Fields.IsNotCompleteFilterCheckBox.IsChecked,
                .IsProjectEfficiency_ByProjectTab = True,
                .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
                .OfficeID = _cfg.Fields.OfficeIDFilterComboBox.SelectedValue,
                .OfficeID_ServiceLineID = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
                .ProjectEfficiency_ByProject_ClientID = row.Value(Fields.ProjectEfficiency_ByClientGrid_Columns.ClientID),
                .TeamMemberUID = row.Value(Fields.ProjectEfficiency_ByClientGrid_Columns.TeamMemberUID)
              }
            App.MainForm.OpenScreen(GetType(Configuration), parameters, False)

        End Select
      End With
    End Sub

    ''' <summary>
    ''' Drills down from a project row to a new instance of this screen on the detail tab, preset to
    ''' that row's client, project and team member.
    ''' </summary>
    Public Sub ProjectEfficiency_ByProjectGrid_ButtonClick(sender As System.Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "PROJECTEFFICIENCY_BYPROJECTGRID_EDITPROJECTEFFICIENCYBUTTON"
            ' Rows without a ProjectID are skipped.
            If row.Value(Fields.ProjectEfficiency_ByProjectGrid_Columns.ProjectID) Is Nothing Then Exit Sub

            ' ClientID and ProjectID go into the detail tab's own client and project filters, so
            ' the spawned screen opens already narrowed to this one project.
            Dim parameters As New SpawnParameters With
              {
                .DateFrom = _cfg.Fields.DateFromFilterDatePicker.Value,
                .DateTo = _cfg.Fields.DateToFilterDatePicker.Value,
                .IsNotComplete = _cfg.Fields.IsNotCompleteFilterCheckBox.IsChecked,
                .IsProjectEfficiencyTab = True,
                .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
                .OfficeID = _cfg.Fields.OfficeIDFilterComboBox.SelectedValue,
                .OfficeID_ServiceLineID = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
                .ProjectEfficiency_ClientID = row.Value(Fields.ProjectEfficiency_ByProjectGrid_Columns.ClientID),
                .ProjectEfficiency_ProjectID = row.Value(Fields.ProjectEfficiency_ByProjectGrid_Columns.ProjectID),
                .TeamMemberUID = row.Value(Fields.ProjectEfficiency_ByProjectGrid_Columns.TeamMemberUID)
              }
            App.MainForm.OpenScreen(GetType(Configuration), parameters, False)

        End Select
      End With
    End Sub

    ''' <summary>
    ''' Handles two buttons on detail rows. One opens the efficiency editor as a modal dialog and
    ''' refreshes afterwards; the other opens the project's details screen without a dialog.
    ''' </summary>
    Public Sub ProjectEfficiencyGrid_ButtonClick(sender As System.Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "PROJECTEFFICIENCYGRID_EDITPROJECTEFFICIENCYBUTTON"
            ' Rows without a ProjectEfficiencyID cannot be edited and are skipped.
            If row.Value(Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID) Is Nothing Then Exit Sub

            ' Only the record key is passed to the editor, which is expected to load the record
            ' itself.
            Dim parameters As New Screens.ProjectEfficiency.Editor.SpawnParameters With
              {
                .ProjectEfficiencyID = row.Value(Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID)
              }
            ' OpenDialog blocks until the editor closes and returns both the dialog result and a
            ' row-version flag.
            Dim result = App.MainForm.OpenDialog(GetType(Screens.ProjectEfficiency.Editor.Configuration), parameters)
            ' A refresh is skipped only when the user cancelled and no row-version validation took
            ' place. A save, or a cancel after a row-version check, for example when the record
            ' changed underneath, still refreshes the screen.
            If result.Result = DialogResult.Cancel AndAlso result.HasRowVersionValidation = False Then Exit Sub

            ' A full screen Refresh rather than a single-grid reload lets every tab pick up the
            ' edited values.
            _cfg.Refresh()

          ' Opens the parent project's details as a separate non-modal screen. This screen is not
          ' refreshed afterwards.
          Case "PROJECTEFFICIENCYGRID_EDITPROJECTBUTTON"
            ' The presence check reads the ProjectEfficiencyID column, while the value passed on
            ' is the row's ProjectID.
            If row.Value(Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID) Is Nothing Then Exit Sub

            Dim parameters As New Screens.Project.Details.SpawnParameters With
              {
                .ProjectID = row.Value(Fields.ProjectEfficiencyGrid_Columns.ProjectID)
              }
            App.MainForm.OpenScreen(GetType(Screens.Project.Details.Configuration), parameters, False)

        End Select
      End With
    End Sub

    ''' <summary>
    ''' A double-click runs the row's edit-efficiency action, but only when that button could be
    ''' used from the row itself.
    ''' </summary>
    Friend Sub ProjectEfficiency_ByTeamMemberGrid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' AndAlso binds tighter than OrElse, so the test reads: Allowed, or else Special together
        ' with not a data action and not modal. For example, a Special button with IsModal True
        ' does not fire on double-click.
        If Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed OrElse
           Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.CurrentPermissionType = PermissionType.Special AndAlso
           Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.EditProjectEfficiencyButton.IsDataAction = False AndAlso
           Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.IsModal = False Then

          ' Reuses the button handler with the button's name, so double-click and button click
          ' follow the same code path.
          ProjectEfficiency_ByTeamMemberGrid_ButtonClick(sender, "PROJECTEFFICIENCY_BYTEAMMEMBERGRID_EDITPROJECTEFFICIENCYBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Follows the same permission test as the team-member grid, using the by-client grid's edit
    ''' button.
    ''' </summary>
    Friend Sub ProjectEfficiency_ByClientGrid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If Fields.ProjectEfficiency_ByClientGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed OrElse
           Fields.ProjectEfficiency_ByClientGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.CurrentPermissionType = PermissionType.Special AndAlso
           Fields.ProjectEfficiency_ByClientGrid_Columns.EditProjectEfficiencyButton.IsDataAction = False AndAlso
           Fields.ProjectEfficiency_ByClientGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.IsModal = False Then

          ProjectEfficiency_ByClientGrid_ButtonClick(sender, "PROJECTEFFICIENCY_BYCLIENTGRID_EDITPROJECTEFFICIENCYBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Follows the same permission test, using the by-project grid's edit button.
    ''' </summary>
    Friend Sub ProjectEfficiency_ByProjectGrid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If Fields.ProjectEfficiency_ByProjectGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed OrElse
           Fields.ProjectEfficiency_ByProjectGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.CurrentPermissionType = PermissionType.Special AndAlso
           Fields.ProjectEfficiency_ByProjectGrid_Columns.EditProjectEfficiencyButton.IsDataAction = False AndAlso
           Fields.ProjectEfficiency_ByProjectGrid_Columns.EditProjectEfficiencyButton.ControlPermissions.IsModal = False Then

          ProjectEfficiency_ByProjectGrid_ButtonClick(sender, "PROJECTEFFICIENCY_BYPROJECTGRID_EDITPROJECTEFFICIENCYBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' On the detail grid, a double-click opens the project details rather than the efficiency
    ''' editor, so its permission test uses EditProjectButton.
    ''' </summary>
    Friend Sub ProjectEfficiencyGrid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' Follows the same precedence as the other grids: Allowed passes on its own, while Special
        ' also needs a non-data, non-modal button.
        If Fields.ProjectEfficiencyGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed OrElse
           Fields.ProjectEfficiencyGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Special AndAlso
           Fields.ProjectEfficiencyGrid_Columns.EditProjectButton.IsDataAction = False AndAlso
           Fields.ProjectEfficiencyGrid_Columns.EditProjectButton.ControlPermissions.IsModal = False Then

          ' Routes to the project-opening branch of the button handler, so no editor dialog is
          ' opened by a double-click.
          ProjectEfficiencyGrid_ButtonClick(sender, "PROJECTEFFICIENCYGRID_EDITPROJECTBUTTON", row)
        End If
      End With
    End Sub

#End Region

#Region "Filter Panel"

    ''' <summary>
    ''' Applies the filter panel. It validates the date range, discards every grid cache and
    ''' refreshes the screen with IsFilterButtonClicked set.
    ''' </summary>
    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Dim messages As New List(Of String)

        ' The date values are Nullable(Of Date). A lifted comparison with an empty side yields
        ' Nothing, which If treats as not true, so the check fires only when both dates are set,
        ' for example 10 Mar as From and 1 Mar as To.
        If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then messages.Add($"'Project Completed Date From' cannot be after 'Project Completed Date To'")

        ' Messages are collected in a list so more checks could be reported together. Any message
        ' stops the refresh, leaving caches and the IsFilterButtonClicked flag untouched.
        If messages.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, messages))
          Exit Sub
        End If

        ' All four caches are cleared so that each grid fails its data-valid test and reloads with
        ' the new filters on the next refresh.
        ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
        ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
        ProjectEfficiencyGrid_DATA.CacheItem = Nothing

        ' The flag must be set before Refresh so the refresh sees a filter that the user has
        ' applied.
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Resets every filter to its default, discards the caches and any drill-down parameters, then
    ''' refreshes with IsFilterButtonClicked False.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
        ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
        ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
        ProjectEfficiencyGrid_DATA.CacheItem = Nothing

        ' A fresh SpawnParameters drops values carried in by a drill-down, so a later Refresh
        ' cannot restore the team member, client or project it preset.
        _cfg.SpawnParameters = New SpawnParameters

        ' Each control below is assigned directly. Any change handler these assignments raise runs
        ' during the clear, before the final Refresh.
        .DateFromFilterDatePicker.Value = Nothing
        .DateToFilterDatePicker.Value = Nothing
        .IsCompleteFilterCheckBox.IsChecked = False
        .IsNotCompleteFilterCheckBox.IsChecked = False
        .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
        .LocationIDFilterComboBox.SelectedValue = Nothing
        .OfficeID_ServiceLineIDFilterComboBox.SelectedValue = Nothing
        .OfficeIDFilterComboBox.SelectedValue = Nothing
        ' The active-team-member box is set to checked rather than cleared, so a cleared panel
        ' still limits results by that flag.
        .IsTeamMemberActiveFilterCheckBox.IsChecked = True
        .ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing
        .ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue = Nothing

        ' Cleared last, so the Refresh that follows treats the screen as not yet filtered.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus into the first control of the content panel so
    ''' keyboard input does not stay in the hidden filters.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' Controls(0) assumes the content panel has at least one child control; SelectNextControl
      ' starts from it going forward.
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter, ready for input.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

#End Region

#Region "TabFilterEvents"

#Region "Tab Filter"

    ''' <summary>
    ''' Each filter-panel handler follows the same pattern: update the Filter button's enablement,
    ''' apply side rules between filters, clear all grid caches, hide content once the screen is
    ''' initialised, then recompute the export state.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          ' The Filter button's modal permission follows the data binder's overall filter
          ' validity, so an invalid combination cannot be applied.
          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          ' A completed-date filter and the not-complete filter are kept exclusive. Setting either
          ' date unchecks Not Complete, and checking Not Complete clears both dates.
          If .DateFromFilterDatePicker.Value.HasValue = True Then .IsNotCompleteFilterCheckBox.IsChecked = False
          ' Clearing every cache makes GetState report invalid grids, which disables all four
          ' export buttons in RefreshState below.
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          ' Before initialisation these events come from the screen setting up its own filters, so
          ' the content panel and filter flag are left alone then.
          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          ' Recomputes the export button state from the caches cleared above.
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        ' Failures while reading or loading filter data mark the screen for abort. The Finally
        ' block then shows the critical-error screen.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        ' Checked on every exit, so an abort set by either catch is acted on before the handler
        ' returns.
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Mirrors the From-date handler for the To date.
    ''' </summary>
    Public Sub DateToFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          ' As with the From date, a set To date unchecks Not Complete; clearing it leaves the box
          ' unchanged.
          If .DateToFilterDatePicker.Value.HasValue = True Then .IsNotCompleteFilterCheckBox.IsChecked = False
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Handles the Complete box using the shared filter-panel pattern.
    ''' </summary>
    Public Sub IsCompleteFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          ' Complete and Not Complete are kept exclusive. Checking Complete unchecks Not Complete,
          ' while unchecking Complete changes nothing else.
          If .IsCompleteFilterCheckBox.IsChecked = True Then _
            .IsNotCompleteFilterCheckBox.IsChecked = False
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Handles the Not Complete box. Besides the shared pattern, it clears conflicting filters and
    ''' rebuilds the client lists of three tabs, because those lists are queried with the
    ''' not-complete flag.
    ''' </summary>
    Public Sub IsNotCompleteFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          ' Clearing the dates when Not Complete is checked keeps the exclusivity rule enforced
          ' from this side too.
          If .IsNotCompleteFilterCheckBox.IsChecked = True Then
            .DateFromFilterDatePicker.Value = Nothing
          End If
          If .IsNotCompleteFilterCheckBox.IsChecked = True Then
            .DateToFilterDatePicker.Value = Nothing
          End If
          If .IsNotCompleteFilterCheckBox.IsChecked = True Then _
            .IsCompleteFilterCheckBox.IsChecked = False
          ' Each client combo first loses its selection so an old client cannot remain selected
          ' against a list that may no longer contain it. The list is then reloaded from the
          ' current panel values.
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue = Nothing
          ' The client list query takes the not-complete flag, location, office, service line and
          ' team member in that positional order. The same query runs separately for each of the
          ' three client combos.
          TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          ' A failed fetch becomes a ScreenDataException, which the catch turns into
          ' abort-and-close. Later combos are not rebuilt after a failure.
          If TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM, False)
          ' The suppression flag brackets only the Initialize call, so loading new list items does
          ' not act as a user selection. The selection itself was cleared before the flag was
          ' raised.
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          ' After a successful rebuild the combo is marked usable through its dependency
          ' permission.
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          ' The by-project tab's client combo is rebuilt the same way from the same five panel
          ' values.
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          ' The detail tab's client combo is rebuilt the same way.
          .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          ' Caches are cleared after the combos are rebuilt. Any grid refresh triggered while the
          ' combos were being rebuilt has already run by this point.
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          ' Once initialised, the panel change hides the content until the user presses Filter
          ' again.
          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A team-member change affects which clients qualify, so the three client combos are rebuilt
    ''' before the caches are cleared.
    ''' </summary>
    Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          ' Selections are cleared tab by tab in the same order as in the Not Complete handler:
          ' by-client, by-project, then detail.
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A location change is another input of the client list query, so the three client combos are
    ''' rebuilt as for a team-member change.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A service line change also narrows the office list, so the office combo is rebuilt first and
    ''' the client combos after it.
    ''' </summary>
    Public Sub OfficeID_ServiceLineIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          ' The office selection must be cleared before the client queries below, because they
          ' read OfficeIDFilterComboBox.SelectedValue. A stale office from another service line
          ' would otherwise narrow the client lists.
          .OfficeIDFilterComboBox.SelectedValue = Nothing
          ' The office list is loaded for the chosen service line only. A failure aborts the
          ' screen before any client combo is touched.
          FILTER_PANEL_DATA.OfficeID_CACHEITEM = Helpers.RENNONOR.DataLayer.Office_SimpleList.Get(.OfficeID_ServiceLineIDFilterComboBox.SelectedValue)
          If FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, Common.DAL.Silos.Office_SimpleList.Fields.OFFICEID, Common.DAL.Silos.Office_SimpleList.Fields.OFFICENAME)
          WFSV.IsSuppressEvents = False
          .OfficeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          ' The client combos are rebuilt with the office now empty, so they reflect the service
          ' line alone.
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' An office change rebuilds the three client combos. The service line and the office list
    ''' itself are left as they are.
    ''' </summary>
    Public Sub OfficeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
          TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
          If TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM, False)
          WFSV.IsSuppressEvents = True
          .ProjectEfficiency_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, Common.DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
          WFSV.IsSuppressEvents = False
          .ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Team-member activity is not an input of the client list query, so this handler only clears
    ''' the caches and refreshes the state.
    ''' </summary>
    Public Sub IsTeamMemberActiveFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid = True Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          ' Clearing all caches disables the exports until the screen is refreshed again.
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised = True Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#End Region

#Region "Tab Filter"

    ''' <summary>
    ''' Tab-level filters act at once. They clear only their own grid's cache and refresh that tab's
    ''' grid without waiting for the Filter button.
    ''' </summary>
    Public Sub ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Raising the tally makes any RefreshGrids call reached from nested events in this
          ' handler return early. The single refresh comes after the decrement below.
          _cfg.TabFilterEventTally.Increment()

          ' Only the team-member grid is invalidated; the other tabs keep their cached rows.
          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing

          ' The decrement must come before the refresh call, otherwise RefreshGrids would see
          ' pending events and return without reloading.
          _cfg.TabFilterEventTally.Decrement()
          ' Called through the configuration's BusinessLogic. The method's own guards still apply,
          ' so it can return early while a screen-wide tab filter refresh is in progress.
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiency_ByTeamMemberTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Follows the same single-grid pattern for the parent user group filter on the team-member
    ''' tab.
    ''' </summary>
    Public Sub ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiency_ByTeamMemberTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Follows the same single-grid pattern for the by-client tab's client filter.
    ''' </summary>
    Public Sub ProjectEfficiency_ByClient_ClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiency_ByClientTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Follows the same pattern for the by-client tab's job title group filter.
    ''' </summary>
    Public Sub ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiency_ByClientTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Follows the same pattern for the by-client tab's parent user group filter.
    ''' </summary>
    Public Sub ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiency_ByClientTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Changing the by-project tab's client also resets and reloads the project list. Any project
    ''' change event raised while that happens runs while the tally is raised, so its own refresh is
    ''' skipped.
    ''' </summary>
    Public Sub ProjectEfficiency_ByProject_ClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ' The project selection is cleared first so a project from the previous client cannot
          ' stay selected.
          .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.SelectedValue = Nothing
          ' A chosen client loads its projects. No client empties the project combo and sets its
          ' permission to Special.
          If .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            ' The first optional argument of the project list query is omitted, so only the client
            ' narrows the list.
            TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM = Helpers.RENNONOR.DataLayer.Project_SimpleList.Get(, .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue)
            If TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM, False)
            WFSV.IsSuppressEvents = True
            .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM.Data, Common.DAL.Silos.Project_SimpleList.Fields.PROJECTID, Common.DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
            WFSV.IsSuppressEvents = False
            .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed

          Else
            ' With no client, the project combo is emptied instead of being loaded with an
            ' unrestricted list.
            .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.Clear()
            ' Special is the permission used here for a project combo that has no parent client
            ' selected.
            .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Special
          End If
          ' The by-project grid cache is cleared once both combos are settled, so the refresh
          ' below queries with the final client and project.
          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing

          ' Decrementing back before the call lets this outer handler's refresh be the one that
          ' reloads the grid.
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiency_ByProjectTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Follows the same single-grid pattern for the by-project tab's project filter.
    ''' </summary>
    Public Sub ProjectEfficiency_ByProject_ProjectIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiency_ByProjectTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Follows the same client-then-project cascade as the by-project tab, applied to the detail
    ''' tab's combos and grid.
    ''' </summary>
    Public Sub ProjectEfficiency_ClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          .ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing
          ' As on the by-project tab, no client leaves the project combo empty with Special
          ' permission.
          If .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM = Helpers.RENNONOR.DataLayer.Project_SimpleList.Get(, .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue)
            If TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM, False)
            WFSV.IsSuppressEvents = True
            .ProjectEfficiency_ProjectIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM.Data, Common.DAL.Silos.Project_SimpleList.Fields.PROJECTID, Common.DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
            WFSV.IsSuppressEvents = False
            .ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allowed

          Else
            .ProjectEfficiency_ProjectIDFilterComboBox.Clear()
            .ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Special
          End If
          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiencyTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Follows the single-grid pattern for the detail tab's project filter.
    ''' </summary>
    Public Sub ProjectEfficiency_ProjectIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiencyTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Follows the single-grid pattern for the detail tab's team role filter.
    ''' </summary>
    Public Sub ProjectEfficiency_TeamRoleIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ProjectEfficiencyGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ProjectEfficiencyTab(sender, e)

        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#End Region

#End Region

#Region "Leave"

    ''' <summary>
    ''' On leaving the field, a From date outside the picker's allowed range is reported with the
    ''' bound shown as dd MMM yyyy and then cleared.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        ' The HasValue test keeps an empty field from being compared at all.
        If .DateFromFilterDatePicker.Value.HasValue Then
          If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
            MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd MMM yyyy}")
            .DateFromFilterDatePicker.Value = Nothing
          End If
        End If
        ' HasValue is tested again because the first check may just have cleared the value. A
        ' cleared field then skips the upper-bound message.
        If .DateFromFilterDatePicker.Value.HasValue Then
          If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
            MessageBoxHelper.ShowOK($"'Project Completed Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd MMM yyyy}")
            .DateFromFilterDatePicker.Value = Nothing
          End If
        End If

      End With
    End Sub

    ''' <summary>
    ''' Applies the same range rules to the To date. An out-of-range value is reported and cleared.
    ''' </summary>
    Public Sub DateToFilterDatePicker_Leave(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        If .DateToFilterDatePicker.Value.HasValue Then
          If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
            MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd MMM yyyy}")
            .DateToFilterDatePicker.Value = Nothing
          End If
        End If
        If .DateToFilterDatePicker.Value.HasValue Then
          If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
            MessageBoxHelper.ShowOK($"'Project Completed Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd MMM yyyy}")
            .DateToFilterDatePicker.Value = Nothing
          End If
        End If

      End With
    End Sub

#End Region

#Region "State"

    ''' <summary>
    ''' Builds the State from the four grid caches. The flag is True only when all four are Nothing;
    ''' a single filled cache makes it False.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        ' Example: after any filter-panel change all four caches are Nothing, so HasInvalidGrid is
        ' True. Once any one grid has a cache item again it becomes False.
        Return New State(
                         ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem Is Nothing AndAlso
                         ProjectEfficiency_ByClientGrid_DATA.CacheItem Is Nothing AndAlso
                         ProjectEfficiency_ByProjectGrid_DATA.CacheItem Is Nothing AndAlso
                         ProjectEfficiencyGrid_DATA.CacheItem Is Nothing
                        )
      End With

    End Function

    ''' <summary>
    ''' Recomputes and applies permissions for the four tabs and four export buttons. It is called
    ''' at the end of each filter-panel handler and has its own abort-and-close handling.
    ''' </summary>
    Public Sub RefreshState()
      Try
        ' Returns without touching CurrentState while a screen-wide tab filter refresh is running.
        If _cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub

        With _cfg.Fields
          ' The state is stored so other code can read it through CurrentState.
          _currentState = GetState()

          ' Every tab and export button has its state permission reset before new state rules are
          ' set. A Disabled set by an earlier call does not carry over once the caches are filled
          ' again.
          .ProjectEfficiency_ByTeamMemberTab.ControlPermissions.ResetState()
          .ProjectEfficiency_ByClientTab.ControlPermissions.ResetState()
          .ProjectEfficiency_ByProjectTab.ControlPermissions.ResetState()
          .ProjectEfficiencyTab.ControlPermissions.ResetState()
          .ExportProjectEfficiency_ByTeamMemberButton.ControlPermissions.ResetState()
          .ExportProjectEfficiency_ByClientButton.ControlPermissions.ResetState()
          .ExportProjectEfficiency_ByProjectButton.ControlPermissions.ResetState()
          .ExportProjectEfficiencyButton.ControlPermissions.ResetState()

          ' All four exports share one condition. When every grid cache is empty, each export
          ' button is state-disabled.
          If _currentState.HasInvalidGrid = True Then _
            .ExportProjectEfficiency_ByTeamMemberButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.HasInvalidGrid = True Then _
            .ExportProjectEfficiency_ByClientButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.HasInvalidGrid = True Then _
            .ExportProjectEfficiency_ByProjectButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.HasInvalidGrid = True Then _
            .ExportProjectEfficiencyButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

          ' The state permissions are combined and applied to the controls only after every reset
          ' and rule above has run.
          .ExportProjectEfficiency_ByTeamMemberButton.ControlPermissions.ApplyPermissionType()
          .ExportProjectEfficiency_ByClientButton.ControlPermissions.ApplyPermissionType()
          .ExportProjectEfficiency_ByProjectButton.ControlPermissions.ApplyPermissionType()
          .ExportProjectEfficiencyButton.ControlPermissions.ApplyPermissionType()
          .ProjectEfficiency_ByTeamMemberTab.ControlPermissions.ApplyPermissionType()
          .ProjectEfficiency_ByClientTab.ControlPermissions.ApplyPermissionType()
          .ProjectEfficiency_ByProjectTab.ControlPermissions.ApplyPermissionType()
          .ProjectEfficiencyTab.ControlPermissions.ApplyPermissionType()
        End With

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        ' Failures are handled the same way as in the filter handlers: abort-and-close is set, and
        ' the Finally block shows the critical-error screen.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub

      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' An immutable snapshot of what RefreshState needs. It currently holds only the
    ''' all-caches-empty flag.
    ''' </summary>
    Public Class State

      ''' <summary>
      ''' This is the only constructor, so every State gets its flag from the argument.
      ''' </summary>
      Public Sub New(hasInvalidGrids As Boolean)
        Me.HasInvalidGrid = hasInvalidGrids
      End Sub

      ''' <summary>
      ''' The constructor body runs after field initialisers, so the True written here is replaced
      ''' by the constructor's argument in every instance.
      ''' </summary>
      Public ReadOnly HasInvalidGrid As Boolean = True

    End Class

#End Region

  End Class

End Namespace
