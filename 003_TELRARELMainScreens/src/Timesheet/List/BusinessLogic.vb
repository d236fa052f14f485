' Handles user actions on the timesheet list screen: the filter panel controls, grid buttons,
' keyboard shortcuts, Excel export, and the dialogs that open the timesheet editor or the client
' selector. Every handler works through the shared configuration object _cfg, reading and writing
' controls on _cfg.Fields and asking _cfg to refresh, show or hide content. Each filter change
' handler follows the same steps: it re-checks filter validity to enable or disable the filter
' button, drops the cached grid data, and hides the content once the screen is initialised. It
' then calls RefreshState, which rebuilds State and recomputes which dependent controls are shown
' or enabled. The Filter and Clear buttons and non-cancelled dialogs reload data through
' _cfg.Refresh, and the change handlers record errors on _cfg, which ends in a critical-error
' close through MainForm.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.Reporting.Helpers
Imports Telerik.WinControls.UI
Imports WinForms = RalnoRo.WinForms
Imports Security = RalnoRo.WinForms.Security

Namespace Timesheet.List
Partial Public Class BusinessLogic

  ''' <summary>
  ''' Screen configuration supplied at construction; every handler reaches controls, data binding
  ''' and screen state through it, so it has to be set before any event is routed here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Snapshot rebuilt by RefreshState from the grid cache and the selected timesheet type;
  ''' RefreshState writes it through the auto-property backing field _currentState, so it is
  ''' read-only to callers.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State

  Public Sub New(ByVal config As Configuration)

    _cfg = config

  End Sub

  Public Sub ADDTIMESHEETBUTTON_Click(sender As Object, e As EventArgs)
    'Button event handlers - execute an action 
    With _cfg.Fields

      ' The editor is pre-filled with the current client, project and timesheet type filters, so a
      ' new timesheet starts from what the user is viewing.
      Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .ProjectID = _cfg.Fields.ProjectIDFilterComboBox.SelectedValue, .TimesheetTypeID = _cfg.Fields.TimesheetTypeIDFilterComboBox.SelectedValue})
      ' Reloads after any result other than Cancel, and also after a Cancel when the editor
      ' reports row-version validation.
      If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
        _cfg.Refresh()
      End If


      ' After a cancel, focus goes back to the first filter control.
      If result.Result = DialogResult.Cancel Then
        _cfg.SelectFirstFilter()
      End If

    End With
  End Sub


  Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With _cfg.Fields
      Try
        ' The eleven current filter values are passed positionally in this fixed order, so the
        ' order must stay aligned with the report's constructor parameters.
        Dim rh As New ReportHelper(New TELRAREL.Common.Reports.Timesheets.Excel.Report(.TimesheetYearFilterComboBox.SelectedValue,
                                                                                    .TeamMemberUIDFilterComboBox.SelectedValue,
                                                                                    .TimesheetTypeIDFilterComboBox.SelectedValue,
                                                                                    .ClientID,
                                                                                    .ProjectIDFilterComboBox.SelectedValue,
                                                                                    .TimesheetSubTypeIDFilterComboBox.SelectedValue,
                                                                                    .CostCentreIDFilterComboBox.SelectedValue,
                                                                                    .LocationIDFilterComboBox.SelectedValue,
                                                                                    .OfficeIDFilterComboBox.SelectedValue,
                                                                                    .DateFromFilterDatePicker.Value,
                                                                                    .DateToFilterDatePicker.Value))




        ' OpenAsExcel signals failure by returning False with ErrorMessage set rather than by
        ' throwing, so that path needs its own message box.
        If Not rh.OpenAsExcel() Then
          MessageBoxHelper.ShowOK(rh.ErrorMessage)
        End If
      Catch e1 As CacheItemException
        ' CacheItemException is caught before the general case because it carries a user-facing
        ' message; any other exception is logged and shown with a generic prefix plus its raw
        ' message.
        MainForm.LogCustomMethodException(e1)
        MessageBoxHelper.ShowOK(e1.UserErrorMessage)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}")
      End Try
    End With

  End Sub

  ''' <summary>
  ''' Screen-level shortcuts. F11 and Alt+C return without acting here. F4 highlights whichever
  ''' filter panel button applies. Alt+F runs the filter and Alt+L clears the filters, each only
  ''' when that button's permission is ENABLED.
  ''' </summary>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

    Try
      With _cfg
        ' Added #H-2704 - 
        '(Function key F11)
        If (e.KeyCode = Keys.F11) Then
          Exit Sub
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          'Close ALT - C
          Exit Sub

          'Expand & Collapse
        ElseIf e.KeyCode = Keys.F4 Then
          'Collapse Filter panel Button
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            ' A zero-width expanded-filter column means the panel is collapsed, so the expand
            ' button is highlighted; at any other width the collapse button is.
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub
        ElseIf e.Alt And e.KeyCode = Keys.F Then
          'Filter if clause Is Filter panel filter button visibility
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ENABLED Then
            ' Selecting the button first moves focus off the current filter control, so its Leave
            ' handling runs before the click logic; null sender and args are passed because
            ' FilterButton_Click does not read them.
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub

          'Clear
        ElseIf e.Alt And e.KeyCode = Keys.L Then
          'Clear ALT - L - Clear Filter panel Clear Button
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ENABLED Then
            .Fields.FilterPanelClearButton.Select()
            ' ClearFilterButton_Click likewise ignores its sender and args.
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If
      End With
    Catch ee As ScreenDataException
      ' A ScreenDataException passes its parameter text and user message into the abort record;
      ' any other exception is recorded on its own.
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Finally runs on success too, but only escalates to a critical error when an abort was
      ' recorded.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)

    ' The grid is initialised once, before any data binding.
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    ' Data is rebound when the screen has not finished initialising, the grid is marked dirty, or
    ' the cached grid data is no longer valid; otherwise the current rows are kept.
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      ' The grid's dependency permission is raised to ENABLED only after a rebind.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.ENABLED
    End If

  End Sub

  ''' <summary>
  ''' Dispatches grid button clicks by name; only GRID_EDITTIMESHEETBUTTON is handled, and any other
  ''' name does nothing.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, ByVal buttonName As String, ByVal row As GridRow)
    With _cfg.Fields

      Select Case buttonName
        Case "GRID_EDITTIMESHEETBUTTON"
          ' Rows without a TimesheetID open no editor.
          If row.Value(Fields.Grid_Columns.TimesheetID) IsNot Nothing Then
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.TimesheetID = row.Value(Fields.Grid_Columns.TimesheetID)})
            ' Same reload rule as adding: refresh unless cancelled, or after a cancel that carried
            ' row-version validation.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
              _cfg.Refresh()

            End If

          End If
      End Select
    End With
  End Sub

  Friend Sub Grid_RowDoubleClick(sender As Object, ByVal row As GridRow)
    With _cfg.Fields
      ' Double-click reuses the edit button's path, but only when the row's IsNotMissing value is
      ' true and the edit button is either ENABLED, or RENDERED while being neither a data action
      ' nor modal. For example, a RENDERED, non-modal, non-data-action button on a row with
      ' IsNotMissing true opens the editor, while the same row with a modal button does not.
      If (Fields.Grid_Columns.EditTimesheetButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ENABLED OrElse (Fields.Grid_Columns.EditTimesheetButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.RENDERED AndAlso Not Fields.Grid_Columns.EditTimesheetButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTimesheetButton.ControlPermissions.IsModal)) AndAlso CBool(row.Value(Fields.Grid_Columns.IsNotMissing)) Then
        Grid_ButtonClick(sender, "GRID_EDITTIMESHEETBUTTON", row)
      End If
    End With
  End Sub

  ''' <summary>
  ''' Validates the date range, then discards the grid cache and marks the filter as applied before
  ''' reloading.
  ''' </summary>
  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim screenFields As Fields = _cfg.Fields
    Dim fltrErrors As New List(Of String)()

    ' Example: From on the 10th and To on the 5th of the same month gives one error and no reload;
    ' equal dates pass.
    If (screenFields.DateFromFilterDatePicker.Value > screenFields.DateToFilterDatePicker.Value) Then
      fltrErrors.Add("'Date From' cannot be after 'Date To'")
    End If

    ' Errors are collected and joined with line breaks, so every failed check is reported in a
    ' single message.
    If fltrErrors.Count > 0 Then

      MessageBoxHelper.ShowOK(String.Join(vbCrLf, fltrErrors))

    Else

      ' Clearing the cache before Refresh makes the grid reload instead of reusing the previous
      ' result.
      Grid_DATA.CacheItem = Nothing

      _cfg.IsFilterButtonClicked = True

      'Refresh Data for all dropdowns and Grids
      _cfg.Refresh()


    End If


  End Sub

  ''' <summary>
  ''' Resets every filter to its default and reloads. The year becomes the system date's year and
  ''' the team member the current user. Both dates become the day before the system date, a one-day
  ''' range, and every other filter is emptied.
  ''' </summary>
  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With _cfg.Fields

      Grid_DATA.CacheItem = Nothing

      ' Replaces the parameters the screen was opened with by a fresh, default set.
      _cfg.SpawnParameters = New SpawnParameters

      'populate the TimesheetYearFilterComboBox with original values
      .TimesheetYearFilterComboBox.SelectedValue = RENNONOR.SysDate?.Year

      'populate the TeamMemberUIDFilterComboBox with original values
      .TeamMemberUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID

      'populate the TimesheetTypeIDFilterComboBox with original values
      .TimesheetTypeIDFilterComboBox.SelectedValue = Nothing

      'populate the ClientIDFilterSelector with original values
      .ClientID = Nothing
      ' ClientID holds the key and the selector shows only the name, so both are cleared together.
      .ClientIDFilterSelector.Value = Nothing

      'populate the ProjectIDFilterComboBox with original values
      .ProjectIDFilterComboBox.SelectedValue = Nothing

      'populate the TimesheetSubTypeIDFilterComboBox with original values
      .TimesheetSubTypeIDFilterComboBox.SelectedValue = Nothing

      'populate the CostCentreIDFilterComboBox with original values
      .CostCentreIDFilterComboBox.SelectedValue = Nothing

      'populate the LocationIDFilterComboBox with original values
      .LocationIDFilterComboBox.SelectedValue = Nothing

      'populate the OfficeIDFilterComboBox with original values
      .OfficeIDFilterComboBox.SelectedValue = Nothing

      'populate the DateFromFilterDatePicker with original values
      .DateFromFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-1)

      'populate the DateToFilterDatePicker with original values
      .DateToFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-1)

      ' Set to False here, whereas the Filter button sets it to True, so the following refresh
      ' sees the filters as not applied.
      _cfg.IsFilterButtonClicked = False

      'Refresh Data for all dropdowns and Grids
      _cfg.Refresh()

    End With


  End Sub

  Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' After collapsing, focus selection starts from the first child of the content panel.
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

  End Sub

  Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    ' Expanding puts focus back on the first filter.
    _cfg.SelectFirstFilter()
  End Sub

  Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As System.EventArgs)


    With _cfg.Fields
      ' The selector opens with no preselected client; on any non-cancel result, both the key and
      ' the display name are copied from the selector's fields.
      Dim result As WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})
      If result.Result <> DialogResult.Cancel Then
        ' ClientID is assigned before the displayed name, so ClientIDFilterSelector_TextChanged,
        ' which reads ClientID, sees the new key if the text change raises it.
        .ClientID = DirectCast(result.Fields, TELRAREL.Main.Screens.Client.Selector.Fields).ClientID
        .ClientIDFilterSelector.Value = DirectCast(result.Fields, TELRAREL.Main.Screens.Client.Selector.Fields).ClientName
      End If

    End With


  End Sub

  ''' <summary>
  ''' The year has no dependent lists, so this handler only revalidates, invalidates the grid and
  ''' recomputes control state.
  ''' </summary>
  Public Sub TimesheetYearFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        ' The IsInitialised guard leaves the content panel untouched for changes made before the
        ' screen has finished initialising.
        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        ' RefreshState runs last so that State sees the emptied grid cache, which in turn disables
        ' export.
        RefreshState()

      End With
    Catch ee As ScreenDataException
      ' A failure anywhere above, including in RefreshState, ends in the abort-and-close path.
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Team member has no dependent lists; the steps match the year handler.
  ''' </summary>
  Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Besides the common steps, a type change clears client, project, sub-type and cost centre, then
  ''' reloads or empties the sub-type list for the new type.
  ''' </summary>
  Public Sub TimesheetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If



        'reset the ClientIDFilterSelector
        If .TimesheetTypeIDFilterComboBox.SelectedValue Is Nothing Then
          ' Each Is Nothing / IsNot Nothing pair covers both cases, so these four fields end up
          ' cleared on every type change, whatever the new value.
          .ClientID = Nothing
          .ClientIDFilterSelector.Value = Nothing
        End If

        If .TimesheetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          .ClientID = Nothing
          .ClientIDFilterSelector.Value = Nothing
        End If

        If .TimesheetTypeIDFilterComboBox.SelectedValue Is Nothing Then
          .ProjectIDFilterComboBox.SelectedValue = Nothing
        End If

        If .TimesheetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          .ProjectIDFilterComboBox.SelectedValue = Nothing
        End If

        If .TimesheetTypeIDFilterComboBox.SelectedValue Is Nothing Then
          .TimesheetSubTypeIDFilterComboBox.SelectedValue = Nothing
        End If

        If .TimesheetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          .TimesheetSubTypeIDFilterComboBox.SelectedValue = Nothing
        End If

        If .TimesheetTypeIDFilterComboBox.SelectedValue Is Nothing Then
          .CostCentreIDFilterComboBox.SelectedValue = Nothing
        End If

        If .TimesheetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          .CostCentreIDFilterComboBox.SelectedValue = Nothing
        End If

        'reset this one ALWAYS
        .TimesheetSubTypeIDFilterComboBox.SelectedValue = Nothing

        'refresh the data
        If .TimesheetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          ' Sub-types are fetched for the chosen type; a failed fetch throws ScreenDataException,
          ' which the catch below turns into an abort-and-close.
          FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM = RENNONOR.DataLayer.TimesheetSubType.Get(.TimesheetTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM)

          ' Events are suppressed while the combo is refilled so its SelectedValueChanged handler
          ' does not run during the reload; the flag is set back to False right after.
          WFSV.IsSuppressEvents = True
          .TimesheetSubTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM.Data, Silos.TimesheetSubType.Fields.TIMESHEETSUBTYPEID, Silos.TimesheetSubType.Fields.TIMESHEETSUBTYPENAME)
          WFSV.IsSuppressEvents = False

          ' With a list loaded the sub-type combo becomes ENABLED; with no type it is emptied and
          ' its dependency permission drops to RENDERED.
          .TimesheetSubTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ENABLED

        Else

          .TimesheetSubTypeIDFilterComboBox.Clear()
          .TimesheetSubTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.RENDERED

        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Reacts to the client text changing: the project selection is cleared, and the project list is
  ''' reloaded for the current ClientID, or emptied when there is no client.
  ''' </summary>
  Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        .ProjectIDFilterComboBox.SelectedValue = Nothing

        If .ClientID IsNot Nothing Then

          ' The first argument is Nothing, so only ClientID narrows the project list; a failed
          ' fetch aborts the screen through the catch below.
          FILTER_PANEL_DATA.ProjectID_CACHEITEM = RENNONOR.DataLayer.Project_SimpleList.Get(Nothing, .ClientID)
          If Not FILTER_PANEL_DATA.ProjectID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectID_CACHEITEM)

          ' Suppressed so the project combo's change handler does not run while it is refilled.
          WFSV.IsSuppressEvents = True
          .ProjectIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectID_CACHEITEM.Data, Silos.Project_SimpleList.Fields.PROJECTID, Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
          WFSV.IsSuppressEvents = False

          ' A loaded project list enables the combo; without a client it is cleared and held at
          ' RENDERED.
          .ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ENABLED

        Else

          .ProjectIDFilterComboBox.Clear()
          .ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.RENDERED

        End If


        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Project has no dependents here; it only revalidates, invalidates the grid and recomputes
  ''' state.
  ''' </summary>
  Public Sub ProjectIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Sub-type changes follow the same common steps, with no dependent lists.
  ''' </summary>
  Public Sub TimesheetSubTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Cost centre changes follow the same common steps, with no dependent lists.
  ''' </summary>
  Public Sub CostCentreIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Location changes follow the same common steps, with no dependent lists.
  ''' </summary>
  Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Office changes follow the same common steps, with no dependent lists.
  ''' </summary>
  Public Sub OfficeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' The ordering of From and To is not checked here; that check happens only when the Filter
  ''' button is clicked.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Same steps as Date From; the ordering check is left to the Filter button.
  ''' </summary>
  Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        'We're going to use the FilterPanelFilterButton as an indicator of control validity.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DISABLED
        End If

        'Reset Content.Data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          'Reset Content so that it doesn't look current
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With
    Catch ee As ScreenDataException
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' When the picker loses focus, an out-of-range value is reported and blanked. For example, with
  ''' MinValue at the start of a year, a date in the previous year shows the message and sets Value
  ''' to Nothing.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

    With _cfg.Fields

      If .DateFromFilterDatePicker.Value IsNot Nothing Then
        If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
          ' The bound is shown as day, abbreviated month name and four-digit year.
          MessageBoxHelper.ShowOK($"'Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd MMM yyyy}")
          .DateFromFilterDatePicker.Value = Nothing
        End If
      End If

      ' Value is re-tested for Nothing because the first check may already have cleared it.
      If .DateFromFilterDatePicker.Value IsNot Nothing Then
        If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd MMM yyyy}")
          .DateFromFilterDatePicker.Value = Nothing
        End If
      End If

    End With

  End Sub

  ''' <summary>
  ''' Same bounds handling as Date From, applied to the Date To picker.
  ''' </summary>
  Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

    With _cfg.Fields

      If .DateToFilterDatePicker.Value IsNot Nothing Then
        If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd MMM yyyy}")
          .DateToFilterDatePicker.Value = Nothing
        End If
      End If

      ' Re-tested because the MinValue check may already have cleared the value.
      If .DateToFilterDatePicker.Value IsNot Nothing Then
        If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd MMM yyyy}")
          .DateToFilterDatePicker.Value = Nothing
        End If
      End If

    End With

  End Sub

  Protected Function GetState() As State

    Dim screenFields As Fields = _cfg.Fields

    ' Passes three flags to State. The first is true when the grid cache is missing or empty. The
    ' second is true when no type is selected or the selected type's ISINTERNAL field matches
    ' False, and the third does the same with ISPROJECT. OrElse means SelectedDataRow is read only
    ' when a type is selected. Example: a type with ISINTERNAL true and ISPROJECT false gives
    ' False, then True, for the last two flags.
    Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
                     screenFields.TimesheetTypeIDFilterComboBox.SelectedValue Is Nothing OrElse ExactMatch(screenFields.TimesheetTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Silos.TimesheetType.Fields.ISINTERNAL), False),
                     screenFields.TimesheetTypeIDFilterComboBox.SelectedValue Is Nothing OrElse ExactMatch(screenFields.TimesheetTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Silos.TimesheetType.Fields.ISPROJECT), False))

  End Function

  ''' <summary>
  ''' Recomputes state-driven permissions: the state layer of each affected control is reset, the
  ''' flags are applied, and ApplyPermissionType pushes the combined result onto each control.
  ''' </summary>
  Public Sub RefreshState()

    Try
      With _cfg.Fields

        _currentState = GetState()

        ' Resetting first means a flag that is now false no longer leaves its earlier RENDERED or
        ' DISABLED in place.
        .GridTab.ControlPermissions.ResetState()
        .ProjectIDFilterComboBox.ControlPermissions.ResetState()
        .TimesheetSubTypeIDFilterComboBox.ControlPermissions.ResetState()
        .CostCentreIDFilterComboBox.ControlPermissions.ResetState()
        .ExportReportButton.ControlPermissions.ResetState()

        ' When the state says the selected type is not a project type, the project combo drops to
        ' RENDERED.
        If _currentState.TimesheetTypeIDFilter_IsNotProject Then
          .ProjectIDFilterComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.RENDERED
        End If

        ' A non-internal type, or no type at all, drops both the sub-type and cost-centre combos
        ' to RENDERED.
        If _currentState.TimesheetTypeIDFilter_IsNotInternal Then
          .TimesheetSubTypeIDFilterComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.RENDERED
        End If

        If _currentState.TimesheetTypeIDFilter_IsNotInternal Then
          .CostCentreIDFilterComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.RENDERED
        End If

        ' Export is disabled when the state reports no grid data; every filter change clears the
        ' cache before calling here, so export stays off until the next reload.
        If _currentState.HasNoGridData Then
          .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.DISABLED
        End If

        .ProjectIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        .TimesheetSubTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        .CostCentreIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        .ExportReportButton.ControlPermissions.ApplyPermissionType()

        ' GridTab is reset and applied even though no flag targets it, so any earlier state
        ' restriction on it is lifted.
        .GridTab.ControlPermissions.ApplyPermissionType()

      End With

    Catch ee As ScreenDataException
      ' RefreshState is also called from handlers that have their own catch blocks; its errors are
      ' recorded and escalated here first.
      _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

End Class
End Namespace
