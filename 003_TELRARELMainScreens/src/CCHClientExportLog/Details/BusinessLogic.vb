Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.ScreenData
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.EventLog.Editor
Imports TELRAREL.Main.Screens.Client.Details


Namespace CCHClientExportLog.Details

  Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration that every handler here reads and changes: the controls in Fields, the
    ''' DataBinder that reloads the grids, the filter-clicked and initialised flags, spawn
    ''' parameters and the abort-and-close status.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "State"

    ''' <summary>
    ''' Set only by RefreshState, from GetState. It stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Keeps the given configuration so that later handlers all work on the same screen.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#Region "Tab change"

    Friend Sub TabChanged(sender As Object, e As EventArgs)

      ' A tab switch runs a full screen refresh. This lets the newly shown tab's grid reload and
      ' lets permissions be worked out again for that tab.
      _cfg.Refresh()

    End Sub

#End Region

#Region "Keyboard"

    ''' <summary>
    ''' Maps keyboard shortcuts to filter-panel actions. F11 and Alt+C are caught on purpose and do
    ''' nothing. F4 highlights whichever filter-panel button is currently shown. Alt+F and Alt+L run
    ''' the filter or clear-filter actions, but only when that button is enabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

      Try

        With _cfg

          If e.KeyCode = Keys.F11 Then
            'DO NOTHING - THis creates known errors

          ElseIf e.Alt And e.KeyCode = Keys.C Then
            'DO NOTHING - THis is the close button

          ElseIf e.KeyCode = Keys.F4 Then


            ' A zero-width expanded-filter column means the panel is collapsed, so the expand
            ' button is highlighted. Any other width highlights the collapse button.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If

          ElseIf e.Alt And e.KeyCode = Keys.F Then

            ' Alt+F is ignored unless the Filter button is enabled. This keeps the shortcut from
            ' getting past the validation that disables the button.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelFilterButton.Select()
              ' Calls the click handler directly with Nothing arguments. FilterButton_Click does
              ' not use sender or e, so this is enough.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If

          ElseIf e.Alt And e.KeyCode = Keys.L Then

            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If

          End If

        End With

      Catch ex As ScreenDataException

        ' ScreenDataException carries extra parameter text and a message for the user, and both
        ' are passed on. Any other exception is recorded with only the exception itself.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        ' This runs after both the normal path and the error path. The flag is read from the
        ' configuration, so an abort set anywhere earlier also leads to the critical-error report
        ' here.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

#End Region

#Region "Refresh Grid - GridTab"

    ''' <summary>
    ''' Refresh handler for the main grid tab. It initialises the grid on first use, then reloads
    ''' data only when needed and enables the grid afterwards.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If

      ' Reloads when the screen has not finished initialising, when the grid is marked dirty, or
      ' when the cached grid data is no longer valid. The filter handlers clear that cache, which
      ' forces this reload.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()

        ' The grid is enabled only after a reload, through its dependency permission.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

      End If

    End Sub

#End Region

#Region "Refresh Grid - EventLog_CCHClientExportTab"

    ''' <summary>
    ''' Does the same work as RefreshGrids_GridTab, but for the event-log grid, its dirty flag and
    ''' its cached data.
    ''' </summary>
    Public Sub RefreshGrids_EventLog_CCHClientExportTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.EventLog_CCHClientExportGrid.IsInitialised Then
        _cfg.Fields.EventLog_CCHClientExportGrid.Initialise()
      End If

      If Not _cfg.IsInitialised OrElse _cfg.Fields.EventLog_CCHClientExportGrid.IsDirty OrElse Not EventLog_CCHClientExportGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_EventLog_CCHClientExportGrid()

        _cfg.Fields.EventLog_CCHClientExportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

      End If

    End Sub

#End Region

#Region "GRID Grid"

    ''' <summary>
    ''' Dispatches grid button clicks by button name. Names that match neither case are ignored.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "GRID_SHOWERRORMESSAGEBUTTON"
            Try

              ' The custom method's result is kept on the configuration. A message is shown only
              ' if that result has one.
              _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_ShowErrorMessageButton_Click(sender, row)

              If _cfg.CustomMethodResult.HasMessage Then
                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
              End If

            Catch ex As Exception
              MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\CCHClientExportLog\CCHClientExportLog.Details\BusinessLogic.vb", "Grid_ButtonClick")
              ' An exception from the custom method is logged, and the user sees its message. It
              ' is not passed to the abort-and-close handling, so the screen stays open.
              MessageBoxHelper.ShowOK("An error occurred while performing the button action:" & vbCrLf & vbCrLf & ex.Message, False)
            End Try

          Case "GRID_EDITCLIENTBUTTON"
            ' The client screen opens only when the row's ClientExportLogID is not Nothing. The
            ' value passed to the new screen is the row's ClientID.
            If row.Value(.Grid_Columns.ClientExportLogID) IsNot Nothing Then
              App.MainForm.OpenScreen(GetType(Client.Details.Configuration), New Client.Details.SpawnParameters() With {
                .ClientID = row.Value(Fields.Grid_Columns.ClientID)
              }, False)
            End If
        End Select

      End With

    End Sub

#End Region

#Region "EVENTLOG Evnet Log - CCHClientExportTab Grid"

    ''' <summary>
    ''' Opens the event-log editor as a dialog for the clicked row and refreshes this screen when
    ''' that may have changed data.
    ''' </summary>
    Public Sub EventLog_CCHClientExportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "EVENTLOG_CCHCLIENTEXPORTGRID_EDITEVENTLOGBUTTON"

            If row.Value(.EventLog_CCHClientExportGrid_Columns.EventLogID) IsNot Nothing Then
              Dim screenresult As ScreenResult

              screenresult = App.MainForm.OpenDialog(GetType(EventLog.Editor.Configuration), New EventLog.Editor.SpawnParameters() With {
                .EventLogID = row.Value(Fields.EventLog_CCHClientExportGrid_Columns.EventLogID)}
                )

              ' The screen refreshes unless the dialog was cancelled. It also refreshes after a
              ' cancel if row-version validation was flagged, so data changed by someone else is
              ' reloaded.
              If screenresult.Result <> DialogResult.Cancel OrElse screenresult.HasRowVersionValidation Then
                _cfg.Refresh()
              End If

            End If

        End Select

      End With

    End Sub

#End Region

#Region "Enter Key pressed in the Grid and EventLog_CCHClientExportGrid Grid - Perform default control Action"

    ''' <summary>
    ''' Double-click or Enter on a main-grid row runs the show-error-message action. This happens
    ''' only if the second dropdown menu item (index 1) is enabled, or is highlighted while being
    ''' neither a data action nor modal, and only if the row's HasErrorMessage value converts to
    ''' True.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

      With _cfg.Fields

        If (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
          (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = PermissionType.Highlighted AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).IsDataAction AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.IsModal)) _
          AndAlso
           CBool(row.Value(.Grid_Columns.HasErrorMessage)) Then

          Grid_ButtonClick(sender, "GRID_SHOWERRORMESSAGEBUTTON", row)

        End If

      End With

    End Sub

    ''' <summary>
    ''' The default action for the event-log grid is the edit button. It uses the same rule: the
    ''' button is enabled, or it is highlighted while being neither a data action nor modal.
    ''' </summary>
    Friend Sub EventLog_CCHClientExportGrid_RowDoubleClick(sender As Object, row As GridRow)

      With _cfg.Fields

        If .EventLog_CCHClientExportGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
          (.EventLog_CCHClientExportGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Highlighted AndAlso Not .EventLog_CCHClientExportGrid_Columns.EditEventLogButton.IsDataAction AndAlso Not .EventLog_CCHClientExportGrid_Columns.EditEventLogButton.ControlPermissions.IsModal) Then

          EventLog_CCHClientExportGrid_ButtonClick(sender, "EVENTLOG_CCHCLIENTEXPORTGRID_EDITEVENTLOGBUTTON", row)

        End If

      End With

    End Sub

#End Region

#Region "Filter button"

    ''' <summary>
    ''' Checks the filters before applying them. If problems are found, they are shown together, one
    ''' per line, and nothing is refreshed.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim problems As New List(Of String)

        ' The date values are nullable, so if either date is empty the comparison is not True and
        ' no problem is added. Example: From 10/03 and To 05/03 gives one problem, so the message
        ' box appears and the grids keep their current data.
        If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
          problems.Add("'Export Date From' cannot be after 'Export Date To'")
        End If

        If problems.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, problems), False)
        Else
          ' Both caches are cleared so the refresh below cannot reuse data loaded under the
          ' earlier filter values.
          Grid_DATA.CacheItem = Nothing
          EventLog_CCHClientExportGrid_DATA.CacheItem = Nothing

          ' This flag is set before Refresh so that the refresh runs knowing the filter was
          ' applied on purpose. The change handlers and Clear Filter set it back to False.
          _cfg.IsFilterButtonClicked = True
          _cfg.Refresh()
        End If

      End With

    End Sub

#End Region

#Region "Clear Filter"

    ''' <summary>
    ''' Puts every filter back to empty and reloads. Spawn parameters are replaced with a new
    ''' instance as well, so values the screen was opened with stop applying.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Grid_DATA.CacheItem = Nothing
        EventLog_CCHClientExportGrid_DATA.CacheItem = Nothing

        'Reset spawn parameters
        _cfg.SpawnParameters = New SpawnParameters()

        ' Sets all four filter controls to Nothing before the refresh, so the data reload sees no
        ' filters.
        .DBSearchTextFilterTextBox.Value = Nothing
        .ClientExportStatusIDFilterComboBox.SelectedValue = Nothing
        .DateFromFilterDatePicker.Value = Nothing
        .DateToFilterDatePicker.Value = Nothing

        ' Clearing counts as no filter applied, unlike FilterButton_Click, which sets this flag to
        ' True.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()

      End With

    End Sub

#End Region

#Region "Collapse Filter button"

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

      ' After collapsing, focus moves on from the first control of the content panel. This keeps
      ' focus off the hidden filter controls.
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub

#End Region

#Region "Expand Filter button"

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

      ' After expanding, focus goes to the first filter control so the user can type straight
      ' away.
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

#End Region

#Region "DBSearchTextFilterTextBox"

    ''' <summary>
    ''' The four filter-change handlers share this pattern. They check the filters again to enable
    ''' or disable the Filter button, clear both grid caches, and, once the screen is initialised,
    ''' reset the filter-clicked flag and hide the content panel. This stops old results from
    ''' showing next to filters that have changed.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid() Then
            ' The Filter button is controlled through its modal permission, so invalid filters
            ' disable it and Alt+F then does nothing.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          EventLog_CCHClientExportGrid_DATA.CacheItem = Nothing

          ' Before initialisation, only validation and cache clearing happen. The content panel
          ' and the filter flag are left alone.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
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

#End Region

#Region "ClientExportStatusIDFilterComboBox"

    ''' <summary>
    ''' Same steps as the search-text handler, triggered by a change in the selected export status.
    ''' </summary>
    Public Sub ClientExportStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          EventLog_CCHClientExportGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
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

#End Region

#Region "DateFromFilterDatePicker"

    ''' <summary>
    ''' Same steps as the search-text handler, triggered by a change in the From date.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          EventLog_CCHClientExportGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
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

#End Region

#Region "DateToFilterDatePicker"

    ''' <summary>
    ''' Same steps as the search-text handler, triggered by a change in the To date.
    ''' </summary>
    Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          EventLog_CCHClientExportGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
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

#End Region

#Region "DateFromFilterDatePicker Leave"

    ''' <summary>
    ''' When focus leaves the From date picker, a value outside the picker's MinValue..MaxValue
    ''' range is reported and cleared.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

      With _cfg.Fields

        ' An empty value skips both checks. After the first check clears the value, HasValue is
        ' False, so the second check cannot fire as well.
        If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
          ' Bounds are shown in day/month/year format.
          MessageBoxHelper.ShowOK($"'Export Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
          .DateFromFilterDatePicker.Value = Nothing
        End If

        If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Export Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
          .DateFromFilterDatePicker.Value = Nothing
        End If

      End With

    End Sub

#End Region

#Region "DateToFilterDatePicker Leave"

    ''' <summary>
    ''' Does the same range check as the From picker, applied to the To date picker with its own
    ''' MinValue and MaxValue.
    ''' </summary>
    Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

      With _cfg.Fields

        If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Export Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
          .DateToFilterDatePicker.Value = Nothing
        End If

        If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Export Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
          .DateToFilterDatePicker.Value = Nothing
        End If

      End With

    End Sub

#End Region

#Region "COMMON CODE - Do not change anything below"

    ''' <summary>
    ''' Builds the screen State from one flag: whether the selected tab's name matches the event-log
    ''' tab's name.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields

        Return New State(
          .Tabs.SelectedTab = .EventLog_CCHClientExportTab.Name
          )

      End With

    End Function

    ''' <summary>
    ''' Works out control permissions again for the current tab. It captures the state first, resets
    ''' each affected control, sets highlight overrides for the state and then applies them.
    ''' ResetState must come first, or a highlight set while on one tab would remain after switching
    ''' tabs.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields

          _currentState = GetState()

          .GridTab.ControlPermissions.ResetState()
          .EventLog_CCHClientExportTab.ControlPermissions.ResetState()
          .DBSearchTextFilterTextBox.ControlPermissions.ResetState()
          .ClientExportStatusIDFilterComboBox.ControlPermissions.ResetState()
          .DateFromFilterDatePicker.ControlPermissions.ResetState()
          .DateToFilterDatePicker.ControlPermissions.ResetState()

          ' The four filter controls are highlighted only when the state flag is set. In every
          ' other state they keep their reset permissions.
          If CurrentState.IsCCHClientExportTab Then
            .DBSearchTextFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.Highlighted
          End If

          If CurrentState.IsCCHClientExportTab Then
            .ClientExportStatusIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Highlighted
          End If

          If CurrentState.IsCCHClientExportTab Then
            .DateFromFilterDatePicker.ControlPermissions.StatePermissionType = PermissionType.Highlighted
          End If

          If CurrentState.IsCCHClientExportTab Then
            .DateToFilterDatePicker.ControlPermissions.StatePermissionType = PermissionType.Highlighted
          End If

          ' The highlight overrides take effect only when ApplyPermissionType runs, which is why
          ' this step follows all the assignments above.
          .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
          .ClientExportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
          .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
          .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

          ' The two tab controls are reset and applied but get no state override, so they always
          ' return to their base permissions.
          .GridTab.ControlPermissions.ApplyPermissionType()
          .EventLog_CCHClientExportTab.ControlPermissions.ApplyPermissionType()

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

#End Region

  End Class

End Namespace
