Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports WFSC = RalnoRo.WinForms.Security

Namespace EventLog.List
  ''' <summary>
  ''' Loads the event log grid and the filter panel combos of the event log list.
  ''' </summary>
  Public Class DataBinder

#Region "Private Members"
    ''' <summary>
    ''' Screen configuration shared with the screen's other classes; every control is reached
    ''' through its Fields, and failures are reported through its abort state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region "Properties"
    Public Property IsDirty As Boolean = False
#End Region

#Region "Constructor"
    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub
#End Region

#Region "Grids"
    ''' <summary>
    ''' The events of the chosen day. Status and job go to the procedure; schedule, scheduled-only
    ''' and the search text narrow its rows here, since the procedure takes none of them.
    ''' </summary>
    Public Sub Refresh_Grid()
      With _cfg.Fields
        Try
          ' Only the date part is kept, so a picker value at 14:30 on some day becomes midnight of
          ' that day, and the upper bound is midnight of the next day. An empty picker gives
          ' Nothing, and the null-propagating AddDays then gives Nothing as well.
          Dim eventDate As Date? = If(.EventDateFilterDatePicker.Value Is Nothing, Nothing, CDate(.EventDateFilterDatePicker.Value).Date)
          ' The result is kept in the shared Grid_DATA module, where Grid_DATA.IsValid later
          ' checks it against the data layer cache and its expiry.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.EventLog_List.Get(.FilterEventStatusIDFilterComboBox.SelectedValue,
                                                                     .JobIDFilterComboBox.SelectedValue,
                                                                     eventDate,
                                                                     eventDate?.AddDays(1))
          ' A failed load leaves through the ScreenDataException handler below, so nothing after
          ' this line runs on bad data.
          If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
          Dim result As DataTable = Grid_DATA.CacheItem.Data
          Dim scheduleID = .ScheduleIDFilterComboBox.SelectedValue
          Dim searchText As String = CStr(.DBSearchTextFilterTextBox.Value)
          ' ToList copies the rows first, so removing rows from the table inside the loop does not
          ' change the sequence being walked.
          For Each row In result.AsEnumerable.ToList
            ' A row goes if any test holds. A schedule is chosen and the row's schedule differs; a
            ' null schedule always differs, since DBNull never equals a number. Scheduled-only is
            ' ticked and the row has no schedule. Or search text is given and none of name,
            ' parameter text and notes contains it, ignoring case. A null column becomes an empty
            ' string and never matches. Example: search "fail" keeps a row whose notes read "Job
            ' FAILED".
            If (scheduleID IsNot Nothing AndAlso Not Equals(row(DAL.Silos.EventLog_List.Fields.SCHEDULEID), CInt(scheduleID))) OrElse
               (.IsScheduledFilterCheckBox.IsChecked AndAlso row.IsNull(DAL.Silos.EventLog_List.Fields.SCHEDULEID)) OrElse
               (Not String.IsNullOrEmpty(searchText) AndAlso
                Not {DAL.Silos.EventLog_List.Fields.EVENTNAME, DAL.Silos.EventLog_List.Fields.PARAMETERTEXT, DAL.Silos.EventLog_List.Fields.NOTES}.Any(
                  Function(column) row(column).ToString.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) >= 0)) Then
              ' Remove takes the row out of the table itself, so the grid never receives it.
              result.Rows.Remove(row)
            End If
          Next
          .Grid.ControlPermissions.RuntimePermissionType = WFSC.PermissionType.Visible
          ' These columns match by name the hidden COLUMN_ grid columns built in Fields; the
          ' defaults mark every loaded row as valid, not deleted, unchanged and free of errors.
          result.Columns.Add(New DataColumn("COLUMN_ISVALID", GetType(Boolean)) With {.DefaultValue = True})
          result.Columns.Add(New DataColumn("COLUMN_ISDELETED", GetType(Boolean)) With {.DefaultValue = False})
          result.Columns.Add(New DataColumn("COLUMN_HASCHANGED", GetType(Boolean)) With {.DefaultValue = False})
          result.Columns.Add(New DataColumn("COLUMN_ERRORFLAG", GetType(Boolean)) With {.DefaultValue = False})
          result.Columns.Add(New DataColumn("COLUMN_ERRORTEXT", GetType(String)) With {.DefaultValue = ""})
          ' The list does not save, so the error button column stays hidden.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WFSC.PermissionType.InvisibleAndDisabled
          ' Dirty and error state are reset before rebinding, so each refresh starts clean
          ' whatever the previous load left.
          .Grid.IsDirty = False
          .Grid.ErrorData = Nothing
          .Grid.RefreshGrid(result)
          ' Runs after the bind so that the runtime and design permission types set above are
          ' applied together.
          .Grid.ControlPermissions.ApplyPermissionType()
        Catch ex As ScreenDataException
          ' The exception carries the failed item's message, parameter text and user message into
          ' the abort.
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' Finally runs after success too; the critical-error screen is shown only when the abort
          ' flag is set.
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub
#End Region

#Region "Filters"
    ''' <summary>
    ''' On first load the date is the system date and the other filters are empty; Schedule and Job
    ''' are filled when a scheduler is chosen (BusinessLogic).
    ''' </summary>
    Public Sub RefreshMainFilters()
      With _cfg.Fields

        ' The flag is raised before the resets and combo loading, and lowered once both combos are
        ' filled.
        WFSV.IsSuppressEvents = True

        ' Defaults are applied only before the screen is initialised; later calls keep the user's
        ' filter choices and only reload the lists.
        If Not _cfg.IsInitialised Then
          .EventDateFilterDatePicker.Value = RENNONOR.SysDate
          .FilterEventStatusIDFilterComboBox.SelectedValue = Nothing
          .SchedulerIDFilterComboBox.SelectedValue = Nothing
          .ScheduleIDFilterComboBox.SelectedValue = Nothing
          .JobIDFilterComboBox.SelectedValue = Nothing
          .IsScheduledFilterCheckBox.IsChecked = False
          .DBSearchTextFilterTextBox.Value = Nothing
        End If

        ' Both lists are fetched anew on every call and kept in FILTER_PANEL_DATA, whose IsValid
        ' checks them against the data layer cache.
        FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM = RENNONOR.DataLayer.EventStatus.Get()
        If Not FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM)
        .FilterEventStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterEventStatusID_CACHEITEM.Data,
                                                      DAL.Silos.EventStatus.Fields.EVENTSTATUSID,
                                                      DAL.Silos.EventStatus.Fields.EVENTSTATUSNAME)

        FILTER_PANEL_DATA.SchedulerID_CACHEITEM = RENNONOR.DataLayer.DBScheduler.Get()
        If Not FILTER_PANEL_DATA.SchedulerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SchedulerID_CACHEITEM)
        .SchedulerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SchedulerID_CACHEITEM.Data,
                                              DAL.Silos.DBScheduler.Fields.SCHEDULERID,
                                              DAL.Silos.DBScheduler.Fields.SCHEDULERNAME)

        WFSV.IsSuppressEvents = False

        ' Filters_IsValid also writes the validation label, so the Filter button state and the
        ' message stay in step.
        If Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WFSC.PermissionType.Read
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WFSC.PermissionType.Disabled
        End If

      End With
    End Sub
#End Region

#Region "Validation"
    ''' <summary>
    ''' All filters are optional; a date outside the picker's range is not valid.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        ' Cleared first so an earlier message does not remain once the date is back in range.
        .Filter_ValidationLabel.Caption = ""
        If .EventDateFilterDatePicker.Value < .EventDateFilterDatePicker.MinValue OrElse .EventDateFilterDatePicker.Value > .EventDateFilterDatePicker.MaxValue Then
          .Filter_ValidationLabel.Caption = "Please enter a valid date"
          Return False
        End If
        Return True
      End With
    End Function
#End Region

  End Class
End Namespace
