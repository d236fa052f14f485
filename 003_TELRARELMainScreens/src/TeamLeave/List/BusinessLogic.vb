' Handles user actions on a team leave list screen: the add, edit, approval and un-approve
' actions, keyboard shortcuts, and validating, applying and resetting filters. Every handler works
' through the shared Configuration in _cfg, whose Refresh reloads the screen after a dialog or
' action reports a change. Each filter change handler re-runs DataBinder.Filters_IsValid to enable
' or disable the Filter button and drops Grid_DATA.CacheItem. Once the screen is initialised, it
' also clears IsFilterButtonClicked and hides the content panel, so old results stay hidden until
' Filter is pressed again. Handlers wrapped in Try turn any exception into an abort state on _cfg,
' which the Finally block passes to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids.Columns
Imports TELRAREL.Main.Screens.TeamLeave.List.Fields
Imports TELRAREL.Main.Screens.TeamLeave.List.Fields.Grid_Columns
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures

Namespace TeamLeave.List
  Public Class BusinessLogic
    ''' <summary>
    ''' Screen configuration that owns the fields, data binder, spawn parameters and abort state
    ''' that every handler reads and changes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub
#Region "Screen specific utility functions"
#End Region
#Region "Form Controls Events"
    ''' <summary>
    ''' Opens the team leave editor with empty spawn parameters, so the dialog starts without an
    ''' existing TeamLeaveID.
    ''' </summary>
    Public Sub ADDTEAMLEAVEBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters())
        ' A cancelled dialog still reloads the list when the result reports row-version
        ' validation, so only a plain cancel skips the refresh.
        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
          _cfg.Refresh()
        End If
        ' On cancel, focus goes back to the first filter; a cancel that carried row-version
        ' validation both refreshes and refocuses.
        If result.Result = DialogResult.Cancel Then
          _cfg.SelectFirstFilter()
        End If
      End With
    End Sub
    ''' <summary>
    ''' Keyboard shortcuts for the screen, checked in order, and each handled key exits at once so
    ''' no later check runs for it.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          ' If the user presses F11 then don't do anything.
          If e.KeyCode = Keys.F11 Then Exit Sub
          ' If the user presses ALT-C then don't do anything.
          If e.Alt And e.KeyCode = Keys.C Then Exit Sub

          ' F4 toggles the filter panel by highlighting whichever button applies, judged from the
          ' current width of the expanded filter panel column.
          If e.KeyCode = Keys.F4 Then
            ' Expand / Collapse filter panel with F4
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.F Then
            ' Alt+F only acts when the Filter button's current permission is Allow; otherwise the
            ' key is swallowed and nothing happens.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.FilterPanelFilterButton.Select()
              ' Selecting the button first moves focus as a click would. Nothing is passed for
              ' sender and args because FilterButton_Click reads neither.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If
          If e.Alt And e.KeyCode = Keys.L Then
            ' Alt+L mirrors Alt+F for the Clear button, with the same permission gate.
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If


        End With
      Catch ex As ScreenDataException
        ' ScreenDataException carries its own parameter text and user message, which are forwarded
        ' so the abort keeps them.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs after either catch, and also after a normal exit if the abort flag was already set.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Initialises the grid on first use, then reloads it only when the screen is not yet
    ''' initialised, the grid is dirty or the cached grid data is not valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised() Then _cfg.Fields.Grid.Initialise()
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
        ' After a reload, the grid's dependency permission is set to Allow.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Allow
      End If
    End Sub
    ''' <summary>
    ''' Dispatches grid row buttons by their name string, so each Case must match the grid button
    ''' name exactly or the click does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITTEAMLEAVEBUTTON"
            ' Rows without a TeamLeaveID are ignored, so no editor opens for them.
            If row.Value(Grid_Columns.TeamLeaveID) IsNot Nothing Then
              Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.TeamLeaveID = row.Value(Grid_Columns.TeamLeaveID)})
              If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
              End If
            End If

          ' The approval editor runs a custom pre-navigation check first, and that check can stop
          ' navigation.
          Case "GRID_EDITTEAMLEAVE_APPROVALBUTTON"
            Try
              _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_EditTeamLeave_ApprovalButton_PreNav(sender, row)
              ' A failed check shows its message only if it has one, then stops without opening
              ' the dialog.
              If Not _cfg.CustomMethodResult.Success Then
                If (_cfg.CustomMethodResult.HasMessage) Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Exit Sub
              End If
            Catch ex As Exception
              ' An exception in the custom method is logged and shown to the user, and it also
              ' stops navigation instead of reaching a screen-level abort.
              MainForm.LogCustomMethodException(ex)
              MessageBoxHelper.ShowOK($"An error occurred while performing the pre navigation action:{vbNewLine}{vbNewLine}{ex.Message}")
              Exit Sub
            End Try
            If row.Value(Grid_Columns.TeamLeaveID) IsNot Nothing Then
              ' Opens the approval editor for the row's TeamLeaveID, using the same refresh rule
              ' as the plain edit button.
              Dim result = App.MainForm.OpenDialog(GetType(TeamLeave_Approval.Editor.Configuration), New TeamLeave_Approval.Editor.SpawnParameters() With {.TeamLeaveID = row.Value(Grid_Columns.TeamLeaveID)})
              If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
              End If
            End If
          ' Un-approve uses the same pre-navigation veto pattern before acting.
          Case "GRID_TEAMLEAVE_UNAPPROVEBUTTON"
            Try
              _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_TeamLeave_UnApproveButton_PreNav(sender, row)
              If Not _cfg.CustomMethodResult.Success Then
                If (_cfg.CustomMethodResult.HasMessage) Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Exit Sub
              End If
            Catch ex As Exception
              MainForm.LogCustomMethodException(ex)
              MessageBoxHelper.ShowOK($"An error occurred while performing the pre navigation action:{vbNewLine}{vbNewLine}{ex.Message}")
              Exit Sub
            End Try
            ' Confirmation, the data call and the refresh all happen inside TeamLeave_UnApprove.
            _cfg.BusinessLogic.TeamLeave_UnApprove(row)

          Case "GRID_EDITDBUSERBUTTON"
            If row.Value(Grid_Columns.TeamLeaveID) IsNot Nothing Then
              ' Opens the user details screen as a screen rather than a dialog, so no refresh of
              ' this list follows.
              App.MainForm.OpenScreen(GetType(DBUser.Details.Configuration), New DBUser.Details.SpawnParameters() With {.DBUserID = row.Value(Grid_Columns.TeamMemberUID)})
            End If
        End Select
      End With
    End Sub
    ''' <summary>
    ''' A double-click acts like the edit button when that button is allowed. Under a Modal
    ''' permission, it acts only for a non-data action whose own permissions are not modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        If EditTeamLeaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse (EditTeamLeaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso Not EditTeamLeaveButton.IsDataAction AndAlso Not EditTeamLeaveButton.ControlPermissions.IsModal) Then
          Grid_ButtonClick(sender, "GRID_EDITTEAMLEAVEBUTTON", row)
        End If
      End With
    End Sub
    ''' <summary>
    ''' Blocks filtering when both dates are set and From is later than To. When either date is
    ''' empty, no range check is made.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim msg As New List(Of String)
        If .FilterFromDateFilterDatePicker.Value.HasValue And .FilterToDateFilterDatePicker.Value.HasValue AndAlso
               .FilterFromDateFilterDatePicker.Value > .FilterToDateFilterDatePicker.Value Then
          msg.Add("'From Date' cannot be after 'To Date'")
        End If
        ' Messages are collected into a list and joined with line breaks, so further checks can
        ' add to the same box.
        If msg.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, msg))
          Exit Sub
        End If
      End With
      ' Drops the cached grid data and marks the filter as explicitly applied before Refresh runs.
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End Sub
    ''' <summary>
    ''' Resets every filter to its default and reloads with IsFilterButtonClicked set to False.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        ' Replaces the spawn parameters with defaults, so values passed in when the screen opened
        ' no longer apply.
        _cfg.SpawnParameters = New SpawnParameters
        ' The year defaults to SysDate's year; the null-conditional gives Nothing when SysDate is
        ' Nothing.
        .LeaveYearFilterComboBox.SelectedValue = RENNONOR.SysDate?.Year
        ' Location is cleared before the team member is set.
        ' LocationIDFilterComboBox_SelectedValueChanged blanks the team member box, so, should it
        ' run, the reverse order would lose the current-user default.
        .LocationIDFilterComboBox.SelectedValue = Nothing
        ' The team member defaults to the current user, not to empty like the other combo boxes.
        .TeamMemberUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID
        .LeaveApproverUIDFilterComboBox.SelectedValue = Nothing
        .LeaveTypeIDFilterComboBox.SelectedValue = Nothing
        .JobTitleIDFilterComboBox.SelectedValue = Nothing
        .FilterFromDateFilterDatePicker.Value = Nothing
        .FilterToDateFilterDatePicker.Value = Nothing
        .IsNotApprovedFilterCheckBox.IsChecked = False

        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub
    ''' <summary>
    ''' Collapses the filter panel and moves focus into the content area.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' The panel found by CONTENT_PANEL is cast to TableLayoutPanel and its first control is used
      ' as the focus start, so it must be that type and hold at least one control.
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
    End Sub
    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub
    ''' <summary>
    ''' Year filter change; this toggles the Filter button's ModalPermissionType, not its current
    ''' permission.
    ''' </summary>
    Public Sub LeaveYearFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If

            Grid_DATA.CacheItem = Nothing
            ' Before initialisation, filter values are being loaded rather than changed by the
            ' user, so the content panel is not hidden then.
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' Location filter change; besides the common handling, it reloads the team member list for the
    ''' chosen location.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If
            ' The team member is cleared first, so a member from the previous location is not kept
            ' against the new one.
            .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
            ' Fetches the user list with Nothing as the first argument and the selected location,
            ' which is itself Nothing when no location is chosen.
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, .LocationIDFilterComboBox.SelectedValue)
            ' A failed fetch is raised as ScreenDataException, so the catch below aborts and
            ' closes the screen.
            If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then
              Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM)
            End If
            ' Events are suppressed while the list is refilled, so repopulating the box does not
            ' fire the team member change handler.
            WFSV.IsSuppressEvents = True
            .TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)
            WFSV.IsSuppressEvents = False
            ' Once refilled, the team member box's dependency permission is set to Allow.
            .TeamMemberUIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow

            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' Team member filter change; it only re-checks the filters and invalidates results, with no
    ''' dependent list to reload.
    ''' </summary>
    Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If

            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' Leave approver filter change, with the same handling as the team member filter.
    ''' </summary>
    Public Sub LeaveApproverUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If

            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' Leave type filter change, with the same handling as the team member filter.
    ''' </summary>
    Public Sub LeaveTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If

            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' Job title filter change, with the same handling as the team member filter.
    ''' </summary>
    Public Sub JobTitleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If

            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' From date change; the From/To ordering is checked later, in FilterButton_Click, not here.
    ''' </summary>
    Public Sub FilterFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If

            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' To date change, handled the same way as the From date.
    ''' </summary>
    Public Sub FilterToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If

            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' Not-approved checkbox toggle, handled like the other filters.
    ''' </summary>
    Public Sub IsNotApprovedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg
          With .Fields
            If _cfg.DataBinder.Filters_IsValid() Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
            End If

            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
              _cfg.IsFilterButtonClicked = False
              _cfg.SetContentPanelVisibility(False)
            End If
          End With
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
    ''' When focus leaves the From date, a value outside the picker's MinValue..MaxValue is reported
    ''' with dd MMM yyyy formatting and then cleared.
    ''' </summary>
    Public Sub FilterFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .FilterFromDateFilterDatePicker.Value IsNot Nothing AndAlso .FilterFromDateFilterDatePicker.Value < .FilterFromDateFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'From Date' cannot be before {.FilterFromDateFilterDatePicker.MinValue:dd MMM yyyy}")
          .FilterFromDateFilterDatePicker.Value = Nothing
        End If
        ' The first check clears an out-of-range value, which makes this check's IsNot Nothing
        ' test fail, so at most one message is shown per leave.
        If .FilterFromDateFilterDatePicker.Value IsNot Nothing AndAlso .FilterFromDateFilterDatePicker.Value > .FilterFromDateFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'From Date' cannot be after {.FilterFromDateFilterDatePicker.MaxValue:dd MMM yyyy}")
          .FilterFromDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same bounds check for the To date against that picker's own MinValue and MaxValue.
    ''' </summary>
    Public Sub FilterToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .FilterToDateFilterDatePicker.Value IsNot Nothing AndAlso .FilterToDateFilterDatePicker.Value < .FilterToDateFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'To Date' cannot be before {.FilterToDateFilterDatePicker.MinValue:dd MMM yyyy}")
          .FilterToDateFilterDatePicker.Value = Nothing
        End If
        If .FilterToDateFilterDatePicker.Value IsNot Nothing AndAlso .FilterToDateFilterDatePicker.Value > .FilterToDateFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'To Date' cannot be after {.FilterToDateFilterDatePicker.MaxValue:dd MMM yyyy}")
          .FilterToDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub
#End Region
#Region "Business Logic"
#Region "Custom Button Click Logic"
#End Region
    ''' <summary>
    ''' Asks for confirmation, runs TeamLeave_Approve for the row's TeamLeaveID with True as its
    ''' second argument, and returns whether the call succeeded.
    ''' </summary>
    Friend Function TeamLeave_UnApprove(row As GridRow) As Boolean
      With _cfg.Fields
        Dim result As ProcResult
        Dim success As Boolean = True
        Dim msg = "Are you sure you want to un-approve this Team Leave?"
        ' The message is a fixed non-empty string, so the confirmation is always shown.
        If Not String.IsNullOrEmpty(msg) AndAlso MessageBoxHelper.ShowYesNo(msg) = DialogResult.No Then
          ' Answering No returns Nothing, which a Boolean function returns as False, and the list
          ' is not refreshed.
          Return Nothing
        End If

        result = DataLayer.TeamLeave_Approve.Execute(row.Value(Grid_Columns.TeamLeaveID), True)
        If Not result.Success Then
          success = False
          ' Only non-validation failures are logged, but the user message is shown for every
          ' failure.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage())
        End If
        ' Refreshes whether or not the call succeeded, so the grid shows the row's current state
        ' either way.
        _cfg.Refresh()
        Return success
      End With
    End Function
#End Region
  End Class
End Namespace
