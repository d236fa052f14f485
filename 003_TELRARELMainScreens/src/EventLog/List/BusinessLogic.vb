' Handles the user's actions on the event log list screen: keyboard shortcuts, the filter panel
' buttons, changes to each filter control, and the buttons and double-clicks on grid rows. All
' shared state lives in the Configuration passed to the constructor, and every handler goes
' through its Fields, DataBinder, flags and Refresh method. A filter change follows one sequence:
' re-check filter validity to enable or disable the Filter button, drop the cached grid data, and,
' once the screen is initialised, hide the results until Filter is pressed. Filter and Clear then
' call Refresh to reload the grid. Grid row actions either open the editor dialog or run a job
' procedure, and then refresh. The guarded handlers record errors on the configuration, and their
' Finally block passes any abort flag to MainForm.ScreenCriticalError.
Namespace EventLog.List

  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration. Handlers read controls, flags and the DataBinder from it, and
    ''' call its Refresh to reload the screen.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Maps shortcut keys to filter panel actions. Any exception is turned into an abort on the
    ''' configuration instead of reaching the form.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

      Try
        With _cfg
          ' Select Case True runs only the first case whose condition is True. F11 and Alt+C
          ' therefore end the match without running anything. Alt+F4 lands in the F4 case, because
          ' that case tests only the key code.
          Select Case True
            Case e.KeyCode = Keys.F11
            Case e.Alt And e.KeyCode = Keys.C
            Case e.KeyCode = Keys.F4
              ' A zero-width expanded filter column means the panel is collapsed, so the expand
              ' button is highlighted; otherwise the collapse button is.
              If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                _cfg.Fields.FilterPanelExpandButton.Highlight()
              Else
                _cfg.Fields.FilterPanelCollapseButton.Highlight()
              End If
            Case e.Alt And e.KeyCode = Keys.F
              ' The shortcut works only while the button's current permission is Read, so a
              ' disabled Filter button cannot be bypassed from the keyboard.
              If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
                .Fields.FilterPanelFilterButton.Select()
                ' Calls the handler through the configuration with Nothing arguments, which works
                ' because the click handlers never read sender or e.
                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
              End If
            Case e.Alt And e.KeyCode = Keys.L
              If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
                .Fields.FilterPanelClearButton.Select()
                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
              End If
            Case Else

          End Select
        End With

      Catch screenDataException As ScreenDataException
        ' A ScreenDataException carries its parameter text and a user-facing message, and both are
        ' passed on so the critical error screen can show them.
        _cfg.SetAbortAndClose(screenDataException,
                              screenDataException.Message,
                              screenDataException.ParameterText,
                              screenDataException.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        ' Tests the flag rather than whether this call threw, so an abort that was set earlier on
        ' the configuration is also reported here.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Initialises the grid once on first use, then reloads its data only when needed.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If

      ' Reloads when the configuration is not yet initialised, when the grid is dirty, or when the
      ' cached grid data is no longer valid. Otherwise the existing rows are kept.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
        ' The grid's dependency permission becomes Read only after a reload, so the grid is not
        ' enabled before it has data.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
      End If

    End Sub


    ''' <summary>
    ''' Dispatches grid button clicks by the button's name string. A name with no matching case is
    ''' ignored.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object,
                                buttonName As String,
                                row As RalnoRo.WinForms.Controls.Grids.GridRow)

      Dim screenFields As Fields = _cfg.Fields

      Select Case buttonName

        Case "GRID_EDITEVENTLOGBUTTON"
          ' A row without an EventLogID opens nothing.
          If Not row.Value(Fields.Grid_Columns.EventLogID) Is Nothing Then
            Dim screenResult As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration),
                                                                                                  New TELRAREL.Main.Screens.EventLog.Editor.SpawnParameters With
                                                                                                      {
                                                                                                        .EventLogID = row.Value(Fields.Grid_Columns.EventLogID)
                                                                                                      })
            ' Refreshes after any result other than Cancel, and also after a Cancel that reports a
            ' row-version validation. For example, a cancelled edit that hit a row-version
            ' conflict still reloads the list so the user sees current data.
            If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
              _cfg.Refresh()
            End If
          End If

        Case "GRID_DBSCHEDULEJOB_RESETBUTTON"
          ' Both job actions refresh the screen themselves, so no refresh is done here.
          _cfg.BusinessLogic.DBScheduleJob_Reset(row)

        Case "GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON"
          _cfg.BusinessLogic.DBScheduleJob_ClearBlockedUntilDateTime(row)

      End Select

    End Sub

    ''' <summary>
    ''' Treats a double-click as a click on the edit button, but only under the same conditions in
    ''' which that button could be used.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

      Dim screenFields As Fields = _cfg.Fields

      ' AndAlso binds tighter than OrElse, so the test is Read, or Modify with the button not a
      ' data action and not modal. For example, Modify with IsModal True does not open the editor.
      If Fields.Grid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read OrElse
         Fields.Grid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify AndAlso
         Fields.Grid_Columns.EditEventLogButton.IsDataAction = False AndAlso Not Fields.Grid_Columns.EditEventLogButton.ControlPermissions.IsModal Then
        Grid_ButtonClick(sender, "GRID_EDITEVENTLOGBUTTON", row)

      End If

    End Sub

    ''' <summary>
    ''' Runs the search for the current filter values.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

      Dim screenFields As Fields = _cfg.Fields

      ' Clearing the cached grid data makes the following Refresh fetch rows again instead of
      ' reusing the previous result.
      Grid_DATA.CacheItem = Nothing
      ' Records that results were asked for. The filter change handlers reset this flag.
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Resets every filter and the spawn parameters, then reloads with no search requested.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters
        ' The date filter goes back to the system date rather than to empty, so the default view
        ' is the current day's date value.
        .EventDateFilterDatePicker.Value = RENNONOR.SysDate
        .FilterEventStatusIDFilterComboBox.SelectedValue = Nothing
        .SchedulerIDFilterComboBox.SelectedValue = Nothing
        .ScheduleIDFilterComboBox.SelectedValue = Nothing
        .JobIDFilterComboBox.SelectedValue = Nothing
        .IsScheduledFilterCheckBox.IsChecked = False
        .DBSearchTextFilterTextBox.Value = Nothing
        ' Cleared after the control resets and before Refresh, so any change handlers triggered by
        ' those assignments cannot leave it True.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()

      End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel and moves focus into the content area.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' Selects the next control after the first control of the content panel, so focus does not
      ' stay on the hidden filter panel.
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Each filter change makes the current results stale and gates the Filter button on the
    ''' validity of the filters.
    ''' </summary>
    Public Sub EventDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields
          ' Invalid filters disable the Filter button through its modal permission, so a search
          ' cannot run with them.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          ' Drops cached rows so the next refresh cannot show data for the old filter values.
          Grid_DATA.CacheItem = Nothing

          ' During initial setup the content panel is left alone. Afterwards the results are
          ' hidden, and the clicked flag is cleared until Filter is pressed again.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

        End With

      Catch screenDataException As ScreenDataException
        _cfg.SetAbortAndClose(screenDataException,
                              screenDataException.Message,
                              screenDataException.ParameterText,
                              screenDataException.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the date picker handler, run for the event status filter.
    ''' </summary>
    Public Sub FilterEventStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

        End With

      Catch screenDataException As ScreenDataException
        _cfg.SetAbortAndClose(screenDataException,
                              screenDataException.Message,
                              screenDataException.ParameterText,
                              screenDataException.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Besides the common steps, cascades the scheduler choice to the schedule and job filters.
    ''' Each of them is cleared and reloaded with only the rows for the selected scheduler.
    ''' </summary>
    Public Sub SchedulerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          'Schedule
          .ScheduleIDFilterComboBox.SelectedValue = Nothing
          ' The selected scheduler is passed as the filter when loading schedules; a scheduler
          ' value of Nothing is passed straight through.
          FILTER_PANEL_DATA.ScheduleID_CACHEITEM = RENNONOR.DataLayer.DBSchedule.Get(Nothing, .SchedulerIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Success Then
            ' A failed load is thrown as a ScreenDataException, so the catch below aborts the
            ' screen with the load result's details.
            Throw New ScreenDataException(FILTER_PANEL_DATA.ScheduleID_CACHEITEM)
          End If
          ' Events are suppressed while the list is repopulated, so refilling the combo does not
          ' run its own change handler partway through this one.
          WFSV.IsSuppressEvents = True
          .ScheduleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ScheduleID_CACHEITEM.Data,
                                               DAL.Silos.DBSchedule.Fields.SCHEDULEID,
                                               DAL.Silos.DBSchedule.Fields.SCHEDULENAME)
          WFSV.IsSuppressEvents = False
          ' Marks the reloaded schedule filter as usable through its dependency permission.
          .ScheduleIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Read

          'Job
          .JobIDFilterComboBox.SelectedValue = Nothing
          ' The job list is loaded for the same scheduler, with the same failure handling and
          ' event suppression as the schedule list.
          FILTER_PANEL_DATA.JobID_CACHEITEM = RENNONOR.DataLayer.DBScheduleJob.Get(True, Nothing, Nothing, .SchedulerIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.JobID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM)
          End If
          WFSV.IsSuppressEvents = True
          .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data,
                                          DAL.Silos.DBScheduleJob.Fields.JOBID,
                                          DAL.Silos.DBScheduleJob.Fields.JOBDISPLAYNAME)
          WFSV.IsSuppressEvents = False
          .JobIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Read

          ' Cached grid data is dropped only after both dependent lists have loaded, because a
          ' failed load jumps straight to the catch.
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

        End With

      Catch screenDataException As ScreenDataException
        _cfg.SetAbortAndClose(screenDataException,
                              screenDataException.Message,
                              screenDataException.ParameterText,
                              screenDataException.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the date picker handler, run for the schedule filter.
    ''' </summary>
    Public Sub ScheduleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

        End With

      Catch screenDataException As ScreenDataException
        _cfg.SetAbortAndClose(screenDataException,
                              screenDataException.Message,
                              screenDataException.ParameterText,
                              screenDataException.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the date picker handler, run for the job filter.
    ''' </summary>
    Public Sub JobIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

        End With

      Catch screenDataException As ScreenDataException
        _cfg.SetAbortAndClose(screenDataException,
                              screenDataException.Message,
                              screenDataException.ParameterText,
                              screenDataException.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the date picker handler, run when the scheduled check box is toggled.
    ''' </summary>
    Public Sub IsScheduledFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

        End With

      Catch screenDataException As ScreenDataException
        _cfg.SetAbortAndClose(screenDataException,
                              screenDataException.Message,
                              screenDataException.ParameterText,
                              screenDataException.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the date picker handler, run on every text change in the search box.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

        End With

      Catch screenDataException As ScreenDataException
        _cfg.SetAbortAndClose(screenDataException,
                              screenDataException.Message,
                              screenDataException.ParameterText,
                              screenDataException.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' When focus leaves the date filter, a value outside the picker's MinValue to MaxValue range
    ''' produces a message showing the limit as dd MMM yyyy, and the value is cleared.
    ''' </summary>
    Public Sub EventDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

      With _cfg.Fields
        If .EventDateFilterDatePicker.Value IsNot Nothing AndAlso .EventDateFilterDatePicker.Value < .EventDateFilterDatePicker.MinValue Then
          Helpers.MessageBoxHelper.ShowOK($"'Event Date' cannot be before {.EventDateFilterDatePicker.MinValue:dd MMM yyyy}", False)
          .EventDateFilterDatePicker.Value = Nothing
        End If

        ' If the first check cleared the value, this check is skipped because the value is now
        ' Nothing.
        If .EventDateFilterDatePicker.Value IsNot Nothing AndAlso .EventDateFilterDatePicker.Value > .EventDateFilterDatePicker.MaxValue Then
          Helpers.MessageBoxHelper.ShowOK($"'Event Date' cannot be after {.EventDateFilterDatePicker.MaxValue:dd MMM yyyy}", False)
          .EventDateFilterDatePicker.Value = Nothing

        End If
      End With

    End Sub

    ''' <summary>
    ''' Runs the clear-blocked-until procedure for the row's JobID. Returns True on success and
    ''' False on failure.
    ''' </summary>
    Friend Function DBScheduleJob_ClearBlockedUntilDateTime(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

      Dim screenFields As Fields = _cfg.Fields

      Dim procResult As DAL.Framework.ProcResult
      Dim retVal As Boolean = True

      ' The job is identified only by the JobID column of the clicked row.
      procResult = RENNONOR.DataLayer.DBScheduleJob_ClearBlockedUntilDateTime.Execute(row.Value(Fields.Grid_Columns.JobID))

      If Not procResult.Success Then
        retVal = False

        ' Validation failures are only shown to the user. Other failures are also logged.
        If procResult.IsNotValidation Then
          MainForm.LogScreenProcResultError(procResult)
        End If

        Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)

      End If

      ' Refreshes whether or not the procedure succeeded, so the grid reflects the job's current
      ' state either way.
      _cfg.Refresh()

      Return retVal

    End Function

    ''' <summary>
    ''' Runs the reset procedure for the row's JobID and handles its result the same way as the
    ''' clear-blocked-until action.
    ''' </summary>
    Friend Function DBScheduleJob_Reset(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

      Dim screenFields As Fields = _cfg.Fields

      Dim procResult As DAL.Framework.ProcResult
      Dim retVal As Boolean = True

      procResult = RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(row.Value(Fields.Grid_Columns.JobID))

      If Not procResult.Success Then
        retVal = False

        If procResult.IsNotValidation Then
          MainForm.LogScreenProcResultError(procResult)
        End If

        Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)

      End If

      ' Refreshes after success and after failure alike.
      _cfg.Refresh()

      Return retVal

    End Function


  End Class

End Namespace
