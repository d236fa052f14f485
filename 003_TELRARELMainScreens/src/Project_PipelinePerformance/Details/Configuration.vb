' Runs a tabbed pipeline-and-performance screen with four grid tabs and a shared filter panel.
' Initialise checks a permission, builds the Fields, DataBinder, BusinessLogic, Controller and
' View helpers once, each handed this Configuration, then selects the default tab and initialises
' the view. ShowScreen clears every filter cache item, combo selection and grid with events
' suppressed, then calls Refresh and marks the screen initialised. Refresh decides whether content
' shows, applies spawn values on the first pass, and rebuilds filters and grids for the selected
' tab only. Controller connects control events to BusinessLogic handlers, and State carries one
' read-only flag.
Namespace Project_PipelinePerformance.Details
#Region " Configuration "

Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Variables "

  Private _view As View

  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' True only while Refresh rebuilds a tab's filters or assigns a spawn value to a tab filter
  ''' combo; each such block sets it back to False straight afterwards.
  ''' </summary>
  Private _IsScreenTabFilterRefreshInProgress As Boolean = False

  ' Gen: _TABCODE_IsInitialised variables

  Private _Project_PipelinePerformanceTab_IsInitialised As Boolean = False
  Private _Project_PipelinePerformanceByTeamRoleTab_IsInitialised As Boolean = False

  ''' <summary>
  ''' Starts True, so Refresh shows content whenever the filters are valid unless other code sets it
  ''' to False. On the first pass, Refresh also forces it True when the spawn parameters carry a
  ''' visible filter value.
  ''' </summary>
  Private _IsFilterButtonClicked As Boolean = True

#End Region

#Region " Interface Properties "

  Public Property IsScreenTabFilterRefreshInProgress() As Boolean
    Get
      Return Me._IsScreenTabFilterRefreshInProgress
    End Get
    Set(value As Boolean)
      Me._IsScreenTabFilterRefreshInProgress = value
    End Set
  End Property

  Public Property Project_PipelinePerformanceTab_IsInitialised() As Boolean
    Get
      Return Me._Project_PipelinePerformanceTab_IsInitialised
    End Get
    Set(value As Boolean)
      Me._Project_PipelinePerformanceTab_IsInitialised = value
    End Set
  End Property

  Public Property Project_PipelinePerformanceByTeamRoleTab_IsInitialised() As Boolean
    Get
      Return Me._Project_PipelinePerformanceByTeamRoleTab_IsInitialised
    End Get
    Set(value As Boolean)
      Me._Project_PipelinePerformanceByTeamRoleTab_IsInitialised = value
    End Set
  End Property

  Public Property IsFilterButtonClicked() As Boolean
    Get
      Return Me._IsFilterButtonClicked
    End Get
    Set(value As Boolean)
      Me._IsFilterButtonClicked = value
    End Set
  End Property

#End Region

#Region " Screen Provided Properties / Methods "

  Public Property SpawnParameters As SpawnParameters

  ''' <summary>
  ''' Declared without a type, so it returns Object and member calls on it, such as ActiveControl
  ''' and GetNextControl, are late bound.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return Me._businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return Me._dataBinder
    End Get
  End Property

  ''' <summary>
  ''' Casts the base class's _fields to this screen's Fields type. It stays Nothing until Initialise
  ''' creates it.
  ''' </summary>
  Friend ReadOnly Property Fields As Fields
    Get
      Return CType(Me._fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' True only when the content panel's focused control is named exactly "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return ( _
        Screen.ActiveControl.Name = "CancelButton" _
      )
    End Get
  End Property

#Region " Overrides "

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    ' The generic spawn parameters are cast to this screen's SpawnParameters, which Refresh reads
    ' for the first-pass tab choice and the preset filter values.
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

    ' Clearing IsInitialised makes the next Refresh take the first-pass path: rebuild the main
    ' filters, apply the spawn tab and filter values, and rebuild the selected tab's filters.
    IsInitialised = False

    Project_PipelinePerformanceTab_IsInitialised = False
    Project_PipelinePerformanceByTeamRoleTab_IsInitialised = False

    Me.ClearAbortAndClose()

    Me.ScreenName = "Project_PipelinePerformance.Details"
    Me.ScreenTitle = "Pipeline & Performance"

    ' When the permission is AccessDenied, the sub exits before any helper is built or the view is
    ' initialised.
    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Pipeline And Performance", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then

      Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Pipeline And Performance"), "You do not have permission to access to this screen", "Initialise")
      Exit Sub

    End If

    Try

      ' Each helper is created only when missing, so later Initialise calls reuse the same
      ' instances. This also means Controller adds its handlers just once. The order matters:
      ' Controller's constructor reads config.Fields and config.BusinessLogic, so both must exist
      ' before it.
      If Me._fields Is Nothing Then
        Me._fields = New Fields(Me)
      End If

      If Me._dataBinder Is Nothing Then
        Me._dataBinder = New DataBinder(Me)
      End If

      If Me._businessLogic Is Nothing Then
        Me._businessLogic = New BusinessLogic(Me)
      End If

      If Me._controller Is Nothing Then
        Me._controller = New Controller(Me)
      End If

      If Me._view Is Nothing Then
        Me._view = New View(Me)
      End If

      ' Passes True here, while Refresh passes False when the filters are invalid.
      Me.Fields.Tabs.SelectDefaultTab(True)

      _view.Initialise()

    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      ' A ScreenDataException passes its message, parameter text and user message on to
      ' SetAbortAndClose; any other exception passes only the exception itself.
      Me.SetAbortAndClose(ex,
         ex.Message,
         ex.ParameterText,
         ex.UserErrorMessage,
         Nothing,
         "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_PipelinePerformance\Project_PipelinePerformance.Details\Configuration.vb",
         "Initialise")

    Catch ex As Exception
      Me.SetAbortAndClose(ex,
        Nothing,
        Nothing,
        Nothing,
        Nothing,
        "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_PipelinePerformance\Project_PipelinePerformance.Details\Configuration.vb",
        "Initialise")

    Finally
      ' Runs whether or not an exception was caught. Unlike Refresh, it reports a critical error
      ' on the abort flag alone.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If

    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()

    ' Applies the permission type to every export button, tab and filter control. The collapse
    ' button is handled separately, through SetContentPanelVisibility.
    With Fields

      .ExportProject_PipelinePerformanceChartButton.ControlPermissions.ApplyPermissionType()
      .ExportProject_PipelinePerformanceSummaryButton.ControlPermissions.ApplyPermissionType()
      .ExportProject_PipelinePerformanceButton.ControlPermissions.ApplyPermissionType()
      .ExportProject_PipelinePerformanceByTeamRoleSummaryButton.ControlPermissions.ApplyPermissionType()
      .ExportProject_PipelinePerformanceByTeamRoleButton.ControlPermissions.ApplyPermissionType()

      .Project_PipelinePerformanceSummaryTab.ControlPermissions.ApplyPermissionType()
      .Project_PipelinePerformanceTab.ControlPermissions.ApplyPermissionType()
      .Project_PipelinePerformanceByTeamRoleSummaryTab.ControlPermissions.ApplyPermissionType()
      .Project_PipelinePerformanceByTeamRoleTab.ControlPermissions.ApplyPermissionType()

      .ReportDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .HasNoParentProjectFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

  Public Overrides Sub ShowScreen()

    ' Drawing stays suspended through the resets below. Refresh, called at the end, suspends again
    ' and finishes with ResumeDrawing.
    Fields.Tabs.SuspendDrawing()

    ' The global suppress flag is raised only while the cache items, combos and grids are reset.
    ' It is lowered before Refresh, so Refresh's own combo assignments run with it off.
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

    ' Each tab filter's cache item is cleared together with its combo selection, so a reshown
    ' screen remembers no tab filter value.
    TAB_PROJECT_PIPELINEPERFORMANCE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM = Nothing
    Fields.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.SelectedValue = Nothing

    TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.TeamRoleID_CACHEITEM = Nothing
    Fields.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.SelectedValue = Nothing

    TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.RoleKPIStatusID_CACHEITEM = Nothing
    Fields.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox.SelectedValue = Nothing
    TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM = Nothing
    Fields.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox.SelectedValue = Nothing

    ' Each of the four grids has its cache item cleared along with its rows.
    Project_PipelinePerformanceSummaryGrid_DATA.CacheItem = Nothing
    Fields.Project_PipelinePerformanceSummaryGrid.Clear()
    Project_PipelinePerformanceGrid_DATA.CacheItem = Nothing
    Fields.Project_PipelinePerformanceGrid.Clear()
    Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CacheItem = Nothing
    Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid.Clear()
    Project_PipelinePerformanceByTeamRoleGrid_DATA.CacheItem = Nothing
    Fields.Project_PipelinePerformanceByTeamRoleGrid.Clear()

    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

    Me.Refresh()

    ' Set only after Refresh returns, so Refresh still sees False during the first show and
    ' applies the spawn parameters. Nothing here checks for an abort before setting it.
    Me.IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      Fields.Tabs.SuspendDrawing()

      ' The main filters are rebuilt on the first pass, when the binder reports IsDirty, or when
      ' the filter panel data is not valid for the current Fields.
      If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse FILTER_PANEL_DATA.IsValid(Me.Fields) = False Then
        _dataBinder.RefreshMainFilters()
      End If

      ' Invalid filters hide the content and send the tabs back to the default tab, whatever the
      ' filter button state.
      If Not _dataBinder.Filters_IsValid() Then
        Me.IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        ' On the first pass, a spawn call with a visible filter value counts as a filter click.
        ' For example, with IsFilterButtonClicked False and valid filters, content still shows
        ' because the flag is forced True here.
        If Me.IsInitialised = False AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
          Me.IsFilterButtonClicked = True
        End If
        Me.IsContentShowing = Me.IsFilterButtonClicked
      End If

      ' Also sets the collapse button's modal permission, which depends on whether the content
      ' panel is found.
      Me.SetContentPanelVisibility(Me.IsContentShowing)

      ' Runs on the first pass only. It switches to the requested tab and presets that tab's combo
      ' only when the spawn value HasValue, with the in-progress flag raised around the
      ' assignment. If both spawn tab flags are True, the second block runs last and its tab stays
      ' selected.
      If Me.IsInitialised = False AndAlso Me.SpawnParameters.IsProject_PipelinePerformanceTab = True Then
        Fields.Tabs.SelectTab("Project_PipelinePerformance")
        Me.IsScreenTabFilterRefreshInProgress = True
        If Me.SpawnParameters.Project_PipelinePerformance_InHouseKPIStatusID.HasValue Then
          Fields.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.SelectedValue = Me.SpawnParameters.Project_PipelinePerformance_InHouseKPIStatusID
        End If
        Me.IsScreenTabFilterRefreshInProgress = False
      End If

      If Me.IsInitialised = False AndAlso Me.SpawnParameters.IsProject_PipelinePerformanceByTeamRoleTab = True Then
        Fields.Tabs.SelectTab("Project_PipelinePerformanceByTeamRole")
        Me.IsScreenTabFilterRefreshInProgress = True
        If Me.SpawnParameters.Project_PipelinePerformanceByTeamRole_TeamRoleID.HasValue Then
          Fields.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.SelectedValue = Me.SpawnParameters.Project_PipelinePerformanceByTeamRole_TeamRoleID
        End If
        Me.IsScreenTabFilterRefreshInProgress = False
      End If

      ' Only the selected tab is refreshed. The two summary tabs have no tab filters, so they go
      ' straight to their grid refresh.
      Select Case Fields.Tabs.SelectedTab
        Case "Project_PipelinePerformanceSummary"
          If Me.IsContentShowing Then
            _businessLogic.RefreshGrids_Project_PipelinePerformanceSummaryTab(Nothing, Nothing)
          End If
          ' Exit Sub inside the Try still runs the Finally, but it skips the scrollbar reset,
          ' RefreshState, focus selection, panel collapse or expand, and ResumeDrawing.
          If Me.IsAbortAndClose Then Exit Sub

        Case "Project_PipelinePerformance"

          Me.IsScreenTabFilterRefreshInProgress = True
          ' A filtered tab rebuilds its tab filters the first time it is refreshed after
          ' Initialise, or whenever its filter data is not valid. The rebuild happens before the
          ' grids, so the grids load against the rebuilt filters.
          If Project_PipelinePerformanceTab_IsInitialised = False OrElse TAB_PROJECT_PIPELINEPERFORMANCE_FILTER_DATA.IsValid(Me.Fields) = False Then
            _dataBinder.RefreshTabFilters_Project_PipelinePerformanceTab()
          End If
          Me.IsScreenTabFilterRefreshInProgress = False

          If Me.IsContentShowing Then
            _businessLogic.RefreshGrids_Project_PipelinePerformanceTab(Nothing, Nothing)
          End If
          If Me.IsAbortAndClose Then Exit Sub
          ' Marked initialised only after the grids refresh without an abort. It is also set when
          ' content is hidden and no grid was loaded.
          Project_PipelinePerformanceTab_IsInitialised = True

        Case "Project_PipelinePerformanceByTeamRoleSummary"
          If Me.IsContentShowing Then
            _businessLogic.RefreshGrids_Project_PipelinePerformanceByTeamRoleSummaryTab(Nothing, Nothing)
          End If
          If Me.IsAbortAndClose Then Exit Sub

        Case "Project_PipelinePerformanceByTeamRole"

          Me.IsScreenTabFilterRefreshInProgress = True
          If Project_PipelinePerformanceByTeamRoleTab_IsInitialised = False OrElse TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.IsValid(Me.Fields) = False Then
            _dataBinder.RefreshTabFilters_Project_PipelinePerformanceByTeamRoleTab()
          End If
          Me.IsScreenTabFilterRefreshInProgress = False

          If Me.IsContentShowing Then
            _businessLogic.RefreshGrids_Project_PipelinePerformanceByTeamRoleTab(Nothing, Nothing)
          End If
          If Me.IsAbortAndClose Then Exit Sub
          Project_PipelinePerformanceByTeamRoleTab_IsInitialised = True
      End Select

      ' The filter panel's scrollbars are reset after its controls may have been rebuilt above.
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      _businessLogic.RefreshState()

      SelectInitialControl()

      ' The main form's menu items are refreshed only when the helper flag allows it.
      If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

      ' The filter panel collapses only when content is showing and auto-collapse is enabled.
      ' Otherwise it expands. Both calls receive IsContentShowing.
      If Me.IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
        RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
      Else
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing()

    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      Me.SetAbortAndClose(ex,
         ex.Message,
         ex.ParameterText,
         ex.UserErrorMessage,
         Nothing,
         "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_PipelinePerformance\Project_PipelinePerformance.Details\Configuration.vb",
         "Refresh")

    Catch ex As Exception
      Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_PipelinePerformance\Project_PipelinePerformance.Details\Configuration.vb", "Refresh")

    Finally
      ' Unlike Initialise, a critical error is reported only when the abort flag is set and
      ' IsNotValidation is also true.
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)

    End Try

  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

    ' Builds the layout from the View that Initialise created.
    Return _view.CreateScreen()

  End Function

  ''' <summary>
  ''' Key handling is passed on to BusinessLogic without change.
  ''' </summary>
  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

    _businessLogic.KeyDown(key)

  End Sub

#End Region

  Public Overrides Sub SelectNext()

    ' Both levels are checked for Nothing, so a call made before Initialise builds Fields does
    ' nothing.
    If Fields IsNot Nothing Then
      If Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End If

  End Sub

  Public Overrides Sub SelectPrevious()

    If Fields IsNot Nothing Then
      If Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End If

  End Sub

  Public Overrides Sub SelectInitialControl()

    ' An InitialControl set on the base class takes priority. The first filter is selected only
    ' when it is Nothing.
    If Me.InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
      Exit Sub
    End If

    SelectFirstFilter()

  End Sub

  ''' <summary>
  ''' Searches recursively for the next control from currentControl, skipping controls whose TabStop
  ''' is False. Each call adds one to currentIndex, and the search gives Nothing once the count
  ''' passes limit. With the defaults, the first call runs at index 1, and Nothing comes back on the
  ''' 51st call, so at most 50 lookups happen. It also returns Nothing when the panel finds no next
  ''' control.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

    currentIndex += 1

    If currentIndex > limit Then
      Return Nothing
    End If

    Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
      Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
    End If

    Return nextControl

  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

    ' Unlike GetNextControl, this uses the WinForms selection rules: tab stops only, nested
    ' containers included, and wrapping past the last control back to the first.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

  End Sub

  Friend Sub SelectFirstFilter()

    ' Starts just after the collapse button on the expanded filter panel and moves forward over
    ' tab-stop controls with nesting and wrap. Focus therefore lands on the first tab-stop filter
    ' control after that button.
    CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)

  End Sub

  Friend Sub SetContentPanelVisibility(isVisible As Boolean)

    With Fields

      Dim splitPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      ' The content panel is looked up on the main form's dock. If it is not found, neither its
      ' visibility nor the collapse button's permission changes.
      splitPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      If splitPanel IsNot Nothing Then
        splitPanel.Visible = isVisible
        ' While content is hidden, the collapse button's modal permission is AccessDenied; showing
        ' content sets it back to None.
        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
      End If

    End With

  End Sub

#End Region

End Class

#End Region

#Region " State "

''' <summary>
''' Holds one flag that can be set only through the constructor; a default State has HasInvalidGrid
''' False.
''' </summary>
Public Structure State

  Public Sub New(HasInvalidGrid As Boolean)

    Me.HasInvalidGrid = HasInvalidGrid

  End Sub

  Public ReadOnly Property HasInvalidGrid As Boolean

End Structure

#End Region

#Region " Controller "

''' <summary>
''' Subscribes BusinessLogic handlers to the tab, export-button, grid, filter-panel and
''' filter-control events. Nothing here removes them. Because Initialise creates Controller only
''' once per Configuration, each handler is added a single time.
''' </summary>
Public Class Controller

  Public Sub New(config As Configuration)

    With config

      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
      AddHandler .Fields.ExportProject_PipelinePerformanceChartButton.Click, AddressOf .BusinessLogic.ExportProject_PipelinePerformanceChartButton_Click
      AddHandler .Fields.ExportProject_PipelinePerformanceSummaryButton.Click, AddressOf .BusinessLogic.ExportProject_PipelinePerformanceSummaryButton_Click
      AddHandler .Fields.ExportProject_PipelinePerformanceButton.Click, AddressOf .BusinessLogic.ExportProject_PipelinePerformanceButton_Click
      AddHandler .Fields.ExportProject_PipelinePerformanceByTeamRoleSummaryButton.Click, AddressOf .BusinessLogic.ExportProject_PipelinePerformanceByTeamRoleSummaryButton_Click
      AddHandler .Fields.ExportProject_PipelinePerformanceByTeamRoleButton.Click, AddressOf .BusinessLogic.ExportProject_PipelinePerformanceByTeamRoleButton_Click

      AddHandler .Fields.Project_PipelinePerformanceSummaryGrid.ButtonClick, AddressOf .BusinessLogic.Project_PipelinePerformanceSummaryGrid_ButtonClick
      AddHandler .Fields.Project_PipelinePerformanceSummaryGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_PipelinePerformanceSummaryGrid_RowDoubleClick
      AddHandler .Fields.Project_PipelinePerformanceGrid.ButtonClick, AddressOf .BusinessLogic.Project_PipelinePerformanceGrid_ButtonClick
      AddHandler .Fields.Project_PipelinePerformanceGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_PipelinePerformanceGrid_RowDoubleClick
      AddHandler .Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid.ButtonClick, AddressOf .BusinessLogic.Project_PipelinePerformanceByTeamRoleSummaryGrid_ButtonClick
      AddHandler .Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_PipelinePerformanceByTeamRoleSummaryGrid_RowDoubleClick
      AddHandler .Fields.Project_PipelinePerformanceByTeamRoleGrid.ButtonClick, AddressOf .BusinessLogic.Project_PipelinePerformanceByTeamRoleGrid_ButtonClick
      AddHandler .Fields.Project_PipelinePerformanceByTeamRoleGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_PipelinePerformanceByTeamRoleGrid_RowDoubleClick

      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      AddHandler .Fields.ReportDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ReportDateFilterDatePicker_ValueChanged
      AddHandler .Fields.ReportDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ReportDateFilterDatePicker_Leave
      ' Pressing Enter in the date picker calls the same handler as the filter button.
      AddHandler .Fields.ReportDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.HasNoParentProjectFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoParentProjectFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox_SelectedValueChanged
    End With

  End Sub

End Class

#End Region

End Namespace
