' Handles the events of the public holidays list. A filter change drops the cached grid data and
' hides the content until Filter is clicked. Filter and Clear set IsFilterButtonClicked and
' refresh. The add and edit paths open the holiday editor as a dialog and refresh the list
' afterwards. Refresh in turn calls RefreshGrids_GridTab, which loads the grid. The keyboard, add,
' edit and filter-combo handlers route errors to SetAbortAndClose and close the screen from their
' Finally block.
Imports RalnoRo
Imports RalnoRo.WinForms

Namespace TeamHoliday.List
  ''' <summary>
  ''' Event handlers of the public holidays list: the year and location filters, and the add and edit
  ''' buttons, which open the holiday editor and reload the list afterwards.
  ''' </summary>
  Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' F4 highlights whichever filter-panel button applies: Expand when the expanded filter column
    ''' has zero width, Collapse otherwise. Alt+F and Alt+L run Filter or Clear only when that
    ''' button is Enabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        If e.KeyCode = Keys.F4 Then
          If Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
        ElseIf e.Alt AndAlso e.KeyCode = Keys.F Then
          If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
            _cfg.Fields.FilterPanelFilterButton.Select()
            FilterButton_Click(Nothing, Nothing)
          End If
        ElseIf e.Alt AndAlso e.KeyCode = Keys.L Then
          If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
            _cfg.Fields.FilterPanelClearButton.Select()
            ClearFilterButton_Click(Nothing, Nothing)
          End If
        End If
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      ' The grid control is initialised lazily, on the first refresh of the Grid tab.
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      ' Data is reloaded on first display or when the cached data is no longer valid.
      If Not _cfg.IsInitialised OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
      End If
    End Sub

    Public Sub ADDTEAMHOLIDAYBUTTON_Click(sender As Object, e As EventArgs)
      Try
        ' The editor is opened with empty spawn parameters, that is, without the TeamHolidayID
        ' that the edit path passes.
        Dim result = Base.App.MainForm.OpenDialog(GetType(Screens.TeamHoliday.Editor.Configuration), New Screens.TeamHoliday.Editor.SpawnParameters)
        ' The list is reloaded unless the dialog was cancelled.
        If result.Result <> DialogResult.Cancel Then
          ' Drops the cached grid data before Refresh, the same step that every path changing the
          ' rows or filters takes.
          Grid_DATA.CacheItem = Nothing
          _cfg.Refresh()
        End If
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)
      Try
        Select Case buttonName
          Case GRID_EDITTEAMHOLIDAYBUTTON
            ' Rows without a TeamHolidayID do nothing. The list is also reloaded when the dialog
            ' reports row-version validation, even if the dialog ended with Cancel.
            If row.Value(Fields.Grid_Columns.TeamHolidayID) IsNot Nothing Then
              Dim result = Base.App.MainForm.OpenDialog(GetType(Screens.TeamHoliday.Editor.Configuration), New Screens.TeamHoliday.Editor.SpawnParameters With {
                .TeamHolidayID = row.Value(Fields.Grid_Columns.TeamHolidayID)})
              If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                Grid_DATA.CacheItem = Nothing
                _cfg.Refresh()
              End If
            End If
        End Select
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)
      ' A double click does what the row's edit button does.
      Grid_ButtonClick(sender, GRID_EDITTEAMHOLIDAYBUTTON, row)
    End Sub

    ''' <summary>
    ''' Marks the filter as applied, then refreshes after dropping the cached grid data.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Resets the spawn parameters and both filter combos to empty, marks the filter as not
    ''' applied, then refreshes.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Grid_DATA.CacheItem = Nothing
      ' Drops the parameters the screen was opened with, so they cannot reapply the old filter.
      _cfg.SpawnParameters = New SpawnParameters
      _cfg.Fields.HolidayYearFilterComboBox.SelectedValue = Nothing
      _cfg.Fields.LocationIDFilterComboBox.SelectedValue = Nothing
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' After collapsing, focus moves to the next tab stop after the content panel's first control,
    ''' wrapping round if needed.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL).Controls.Item(0), True)
    End Sub

    ''' <summary>
    ''' After expanding, focus goes to SelectFirstFilter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' The Filter button is enabled only while DataBinder.Filters_IsValid accepts the filters.
    ''' Before IsInitialised is set, the content stays visible. Afterwards any change hides the
    ''' content and clears IsFilterButtonClicked.
    ''' </summary>
    Public Sub HolidayYearFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
          End If
          ' Rows loaded under the old filter are not reused; the content hides until Filter is clicked again.
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Follows the same rules as the year filter: the Filter button follows Filters_IsValid, and
    ''' after initialisation a change hides the content and clears IsFilterButtonClicked.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
          End If
          ' Rows loaded under the old filter are not reused; the content hides until Filter is clicked again.
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

  End Class
End Namespace
