' Handles user actions on the project type list screen: opening the details screen to add or edit,
' exporting an Excel report from the filter controls, keyboard shortcuts, filter changes and grid
' refresh. Every handler works through the Configuration given to the constructor, reading and
' changing its Fields, DataBinder and flags. Filter changes clear the cached grid data, hide the
' content panel once the screen is initialised, and call RefreshState. RefreshState builds a State
' from whether that cache holds data and enables or disables export from it. Most handlers pass
' errors to SetAbortAndClose and, once the abort flag is set, report them through
' ScreenCriticalError in a Finally block.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.ProjectType.Details
Imports TELRAREL.Common.Reports
Imports TELRAREL.Main.Screens.ProjectType.List.Fields
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Helpers


Namespace ProjectType.List

Partial Public Class BusinessLogic
  ''' <summary>
  ''' Shared screen configuration; every handler depends on it, so it must be supplied at
  ''' construction.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Written only by RefreshState and exposed through CurrentState.
  ''' </summary>
  Private _currentState As State
  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Opens the details screen with default spawn parameters, whereas the grid edit button sets Mode
  ''' to EDIT and a ProjectTypeID.
  ''' </summary>
  Public Sub ADDPROJECTTYPEBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Dim spawnParameters As New TELRAREL.Main.Screens.ProjectType.Details.SpawnParameters
    With _cfg.Fields
      App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ProjectType.Details.Configuration), spawnParameters, False)
    End With
  End Sub

  Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try
        Dim titleParameter As String = Nothing
        Dim parametersSubTitle As String = Nothing
        ' Uses the filter values currently in the controls. If the active checkbox holds no value,
        ' IsChecked.Value throws, and the general handler below reports it.
        Dim reportWorkSheet As IReport = New TELRAREL.Common.Reports.ProjectType.Excel.Report(.TaxAuthorityIDFilterComboBox.SelectedValue, .FilterExtensionTypeIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked.Value)
        Dim reportHelper As New ReportHelper(reportWorkSheet)

        ' OpenAsExcel signals failure by returning False and filling ErrorMessage, not by
        ' throwing.
        If Not reportHelper.OpenAsExcel(titleParameter, parametersSubTitle) Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
        End If

      Catch ex As CacheItemException
        ' Caught before the general Exception so that the exception's own user-facing message is
        ' shown rather than the generic text.
        MainForm.LogCustomMethodException(ex)

        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)

        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}", False)
      End Try
    End With
  End Sub

  ''' <summary>
  ''' F11 and Alt+C return without doing anything, and any key not listed here falls through
  ''' unhandled.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)

    Try
      With _cfg
        If e.KeyCode = Keys.F11 Then
          Exit Sub
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          Exit Sub
        ElseIf e.KeyCode = Keys.F4 Then
          ' A width of 0 means the expanded filter column is collapsed, so the expand button is
          ' highlighted; any other width highlights collapse.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0F Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If

          Exit Sub
        ElseIf e.Alt And e.KeyCode = Keys.F Then
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            ' Runs the filter handler only when its button is enabled. The sender and args are
            ' passed as Nothing because that handler does not read them.
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If

          Exit Sub
        ElseIf e.Alt And e.KeyCode = Keys.L Then
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If

          Exit Sub
        End If
      End With

    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Sits in Finally so that an abort set by either catch, or one already pending on the
      ' configuration, reaches ScreenCriticalError.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  '-------------------------------------------------------------------------------------------------------
  ' GRID_DATA EVENT HANDLERS
  '-------------------------------------------------------------------------------------------------------
  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
    ' The grid is initialised once. Data is reloaded only when the screen is not yet initialised,
    ' the grid is dirty, or the grid data is not valid.
    With _cfg
      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If

      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
        ' After a reload, the grid's dependency permission is set to Enabled.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If
    End With
  End Sub

  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

    With _cfg.Fields
      Select Case buttonName
        Case "GRID_EDITPROJECTTYPEBUTTON"
          ' This is the only button name handled. A row without a ProjectTypeID is ignored, so no
          ' details screen opens.
          If row.Value(.Grid_Columns.ProjectTypeID) IsNot Nothing Then
            Dim spawnParameters As New TELRAREL.Main.Screens.ProjectType.Details.SpawnParameters
            spawnParameters.Mode = TELRAREL.Common.DAL.Constants.Enums.Action.EDIT
            spawnParameters.ProjectTypeID = row.Value(.Grid_Columns.ProjectTypeID)
            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ProjectType.Details.Configuration), spawnParameters, False)
          End If
      End Select
    End With
  End Sub

  Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' AndAlso binds tighter than OrElse, so Enabled alone is enough. Modal also requires that
      ' the button is not a data action and its permissions are not modal. For example, Modal with
      ' IsDataAction True does nothing.
      If Grid_Columns.EditProjectTypeButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse Grid_Columns.EditProjectTypeButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal AndAlso Not Grid_Columns.EditProjectTypeButton.IsDataAction AndAlso Not Grid_Columns.EditProjectTypeButton.ControlPermissions.IsModal Then
        Grid_ButtonClick(sender, "GRID_EDITPROJECTTYPEBUTTON", row)
      End If
    End With
  End Sub

  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Clearing the cache makes GetState report no grid data until the cache is filled again.
      Grid_DATA.CacheItem = Nothing
      ' Marks that filtering was requested explicitly, before Refresh runs.
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub

  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing
      ' Resets spawn parameters and filters to their defaults: both combos empty and the active
      ' box checked.
      _cfg.SpawnParameters = New SpawnParameters
      .TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
      .FilterExtensionTypeIDFilterComboBox.SelectedValue = Nothing
      .IsActiveFilterCheckBox.IsChecked = True
      ' Unlike FilterButton_Click, leaves the flag False so the refresh is not treated as an
      ' explicit filter.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' Focus moves from the first control of the content panel. This needs that panel to be a
    ' TableLayoutPanel with at least one control.
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0))
  End Sub

  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  Public Sub TaxAuthorityIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' The filter button's modal permission follows filter validity, so invalid filters cannot
        ' be applied.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Cached rows no longer match the filters, so they are dropped and export becomes disabled
        ' through RefreshState.
        Grid_DATA.CacheItem = Nothing

        ' During initialisation the content panel and filter flag are left alone, so only later
        ' user changes hide the stale results.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
  ''' Same steps as the tax authority handler, for the extension type filter.
  ''' </summary>
  Public Sub FilterExtensionTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
  ''' Same steps as the tax authority handler, for the active checkbox.
  ''' </summary>
  Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  '-------------------------------------------------------------------------------------------------------
  ' OTHER
  '-------------------------------------------------------------------------------------------------------
  Protected Function GetState() As State
    With _cfg.Fields
      ' Passes True to State when the cache is missing or its Data is empty. For example, straight
      ' after a filter change the cache is Nothing, so this passes True.
      Return New State((Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)))
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        ' Permissions are reset first so a Disabled state from an earlier call does not persist
        ' once data exists.
        .GridTab.ControlPermissions.ResetState()
        .ExportReportButton.ControlPermissions.ResetState()

        If _currentState.HasNoGridData Then
          .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        ' Applied after the state permission is set, so the new export setting takes effect.
        .ExportReportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
