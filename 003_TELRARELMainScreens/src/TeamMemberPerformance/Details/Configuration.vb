' Drives a performance screen titled "My Performance" with several report tabs that share a filter
' panel. Initialise checks the user's permission and creates the Fields, DataBinder,
' BusinessLogic, Controller and View helpers once, handing each this configuration. ShowScreen
' then clears every filter cache item and grid and calls Refresh. Refresh reloads main and per-tab
' filters when they are stale, refreshes the grids of the selected tab and sets the content and
' filter panel state. Controller routes control events to BusinessLogic. Errors in Initialise and
' Refresh go through SetAbortAndClose, and the main form's ScreenCriticalError is then called when
' IsAbortAndClose is set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TeamMemberPerformance.Details

  ''' <summary>
  ''' Screen configuration that owns the helper objects and the per-tab flags Refresh uses to decide
  ''' whether each tab's filters must be reloaded.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class-level Declarations "

    ''' <summary>
    ''' Helpers are created once in Initialise and kept across later Initialise calls, because each
    ''' is only built when its field is still Nothing.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Set True only while Refresh reloads a tab's filters or applies a spawned filter value, and
    ''' set back to False right after.
    ''' </summary>
    Private _IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' The three tab flags start False, are reset by Initialise, and are set True only after that
    ''' tab's Refresh branch finishes without an abort. While a flag is False, Refresh reloads that
    ''' tab's filters unconditionally.
    ''' </summary>
    Private _ProjectEfficiency_ByTeamMemberTab_IsInitialised As Boolean = False
    Private _ProjectEfficiencyTab_IsInitialised As Boolean = False
    Private _ProjectQuality_ReportTab_IsInitialised As Boolean = False
    ''' <summary>
    ''' Starts True. When the main filters are valid, Refresh copies it into IsContentShowing, so it
    ''' decides whether the content panel is shown.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True

    Private _SpawnParameters As SpawnParameters

#End Region

#Region " Constructors "

    Sub New()
    End Sub

#End Region

#Region " Public Properties "

    Public Property IsScreenTabFilterRefreshInProgress As Boolean
      Get
        Return _IsScreenTabFilterRefreshInProgress
      End Get
      Set(ByVal Value As Boolean)
        _IsScreenTabFilterRefreshInProgress = Value
      End Set
    End Property

    Public Property ProjectEfficiency_ByTeamMemberTab_IsInitialised As Boolean
      Get
        Return _ProjectEfficiency_ByTeamMemberTab_IsInitialised
      End Get
      Set(ByVal Value As Boolean)
        _ProjectEfficiency_ByTeamMemberTab_IsInitialised = Value
      End Set
    End Property

    Public Property ProjectEfficiencyTab_IsInitialised As Boolean
      Get
        Return _ProjectEfficiencyTab_IsInitialised
      End Get
      Set(ByVal Value As Boolean)
        _ProjectEfficiencyTab_IsInitialised = Value
      End Set
    End Property

    Public Property ProjectQuality_ReportTab_IsInitialised As Boolean
      Get
        Return _ProjectQuality_ReportTab_IsInitialised
      End Get
      Set(ByVal Value As Boolean)
        _ProjectQuality_ReportTab_IsInitialised = Value
      End Set
    End Property

    Public Property IsFilterButtonClicked As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(ByVal Value As Boolean)
        _IsFilterButtonClicked = Value
      End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal Value As SpawnParameters)
        _SpawnParameters = Value
      End Set
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Stores the spawn parameters and resets the initialised flags before anything else, so the
    ''' next ShowScreen/Refresh treats the screen as newly opened.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = spawnParameters

      ' With IsInitialised False, Refresh always reloads the main filters and may apply spawn
      ' parameters.
      MyBase.IsInitialised = False

      Me.ProjectEfficiency_ByTeamMemberTab_IsInitialised = False
      Me.ProjectEfficiencyTab_IsInitialised = False
      Me.ProjectQuality_ReportTab_IsInitialised = False

      ' Clears any abort left from an earlier run, so the Finally check below reflects only this
      ' call.
      ClearAbortAndClose()

      MyBase.ScreenName = "TeamMemberPerformance.Details"
      MyBase.ScreenTitle = "My Performance"

      ' A denied "My Performance" permission skips creating the helpers entirely, so Refresh and
      ' other members must not be reached in that case.
      If (WFSV.CurrentUser.SecurityContext.GetPermissionType("My Performance") = PermissionType.AccessDenied) Then

        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "My Performance"), "You do not have permission to access to this screen", "Initialise")

      Else

        Try

          ' only need to instantiate these at the Initialise Sequence
          If (_fields Is Nothing) Then
            ' Controller is created after Fields and BusinessLogic because its constructor
            ' attaches handlers from both. View comes last and can use all of them.
            _fields = New Fields(Me)
          End If
          If (Me._dataBinder Is Nothing) Then
            Me._dataBinder = New DataBinder(Me)
          End If
          If (Me._businessLogic Is Nothing) Then
            Me._businessLogic = New BusinessLogic(Me)
          End If
          If (Me._controller Is Nothing) Then
            Me._controller = New Controller(Me)
          End If
          If (Me._view Is Nothing) Then
            Me._view = New View(Me)
          End If

          ' we always select the Default Tab first
          Me.Fields.Tabs.SelectDefaultTab(selectIfPrevious:=True)

          ' initialised the screen elements based on the Package
          Me._view.Initialise()

        Catch ex As ScreenDataException
          SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          SetAbortAndClose(ex)
        Finally

          ' Only an abort raised in this Try reaches here, because the flag was cleared at the
          ' start of the method.
          If (IsAbortAndClose = True) Then
            My.Forms.MainForm.ScreenCriticalError(screen:=Me)
          End If

        End Try

      End If

    End Sub

    ''' <summary>
    ''' Applies the stored permission type to each listed button, tab and filter control. Controls
    ''' not listed here keep whatever state they already have.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Me.Fields
        .ProjectQuality_Report_ExportProjectQuality_BreakdownButton.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByTeamMemberTab.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiencyTab.ControlPermissions.ApplyPermissionType()
        .Project_DIRKPIPerformanceByTeamMemberSummaryTab.ControlPermissions.ApplyPermissionType()
        .ProjectQuality_ByTeamMemberTab.ControlPermissions.ApplyPermissionType()
        .ProjectQuality_ReportTab.ControlPermissions.ApplyPermissionType()
        .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectQuality_Report_TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    ''' <summary>
    ''' Drawing is suspended here and suspended again inside Refresh, which resumes it once on its
    ''' success path.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      Me.Fields.Tabs.SuspendDrawing()

      ' The filter combo boxes and grids below are cleared while WFSV.IsSuppressEvents is True. It
      ' is set back to False before Refresh, so Refresh's own selections are not made in that
      ' state.
      WFSV.IsSuppressEvents = True

      ' clear all Filter values to so that FILTER_PANEL_DATA.IsValid returns False (so that Initialise gets run)
      FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
      ' Clearing a cached filter value and its combo box together keeps the matching IsValid check
      ' False, so Refresh reloads that filter list.
      Me.Fields.ProjectEfficiency_ByTeamMember_IsTeamMemberActiveFilter = False

      TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = Nothing
      Me.Fields.ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing

      TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM = Nothing
      Me.Fields.ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing

      TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM = Nothing
      Me.Fields.ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue = Nothing

      TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM = Nothing
      Me.Fields.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = Nothing

      ' clear CacheItems
      ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
      ' Each grid's cache item is set to Nothing alongside clearing the grid, so no earlier result
      ' survives into the new session.
      Me.Fields.ProjectEfficiency_ByTeamMemberGrid.Clear()

      TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
      Me.Fields.TimesheetKPI_SummaryGrid.Clear()

      ProjectEfficiencyGrid_DATA.CacheItem = Nothing
      Me.Fields.ProjectEfficiencyGrid.Clear()

      Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
      Me.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.Clear()

      ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
      Me.Fields.ProjectQuality_ByTeamMemberGrid.Clear()

      ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
      Me.Fields.ProjectQuality_ByTeamMemberRoleGrid.Clear()

      ProjectQuality_ReportGrid_DATA.CacheItem = Nothing
      Me.Fields.ProjectQuality_ReportGrid.Clear()

      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False at this point, so Refresh reloads the main filters, honours
      ' spawn parameters and runs each tab's first-time branch.
      Refresh()

      ' setting to True here is the End of the initial Initialise sequence of events (such that if a Filter is changed, previously selected Controls could then be reselected - as the OnControlGotFocus event will get raised)
      MyBase.IsInitialised = True

    End Sub

    ''' <summary>
    ''' Rebuilds the visible state in a fixed order: main filters, content visibility, spawned tab,
    ''' the selected tab's filters and grids, then scrollbars, business state, focus, menu and
    ''' filter panel collapse.
    ''' </summary>
    Public Overrides Sub Refresh()

      Try

        Me.Fields.Tabs.SuspendDrawing()

        ' Main filters are reloaded on the first pass, when the DataBinder reports unsaved
        ' changes, or when the cached main filter data no longer matches Fields.
        If (MyBase.IsInitialised = False) OrElse (_dataBinder.IsDirty = True) OrElse (FILTER_PANEL_DATA.IsValid(Me.Fields) = False) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' if there are no currently valid choices in the FilterPanel (such as no Period IDs for the User to choose from, then remove any previous screen elements (so that we can't use them) 
        If (_dataBinder.Filters_IsValid() = False) Then

          ' With no valid main filter choices the content is hidden and the default tab is
          ' selected, so tab grids are not refreshed below.
          MyBase.IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab(False)

        Else

          ' Permission has already been validated
          If (MyBase.IsInitialised = False) AndAlso (Me.SpawnParameters.HasVisibleFilterSpawnCallValue) Then
            ' On the first pass, spawn parameters with a visible filter value force the content to
            ' show as if Filter had been pressed.
            IsFilterButtonClicked = True
          End If

          MyBase.IsContentShowing = IsFilterButtonClicked

        End If

        ' Applied before any grid refresh, so a hidden panel also turns off the collapse button
        ' through its modal permission.
        SetContentPanelVisibility(MyBase.IsContentShowing)

        ' Only on the first pass: the spawn can open the ProjectQuality_Report tab and preset its
        ' team role filter. The Select Case below then handles that tab.
        If (MyBase.IsInitialised = False) AndAlso (Me.SpawnParameters.IsProjectQuality_ReportTab = True) Then
          Me.Fields.Tabs.SelectTab("ProjectQuality_Report")
          ' The flag stays True while the spawned team role is written into the combo box, then is
          ' cleared.
          Me.IsScreenTabFilterRefreshInProgress = True
          If (Me.SpawnParameters.ProjectQuality_Report_TeamRoleID.HasValue = True) Then
            Me.Fields.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = Me.SpawnParameters.ProjectQuality_Report_TeamRoleID
          End If
          Me.IsScreenTabFilterRefreshInProgress = False
        End If

        ' Only the selected tab is refreshed. Other tabs keep their filters and grids until they
        ' are selected and Refresh runs again.
        Select Case Me.Fields.Tabs.SelectedTab
          Case "ProjectEfficiency_ByTeamMember"
            Me.IsScreenTabFilterRefreshInProgress = True
            ' Tab filters are reloaded on this tab's first visit or when the cached tab filter
            ' data no longer matches Fields. Otherwise the existing choices are kept.
            If (ProjectEfficiency_ByTeamMemberTab_IsInitialised = False) OrElse (TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.IsValid(Me.Fields) = False) Then
              _dataBinder.RefreshTabFilters_ProjectEfficiency_ByTeamMemberTab()
            End If
            Me.IsScreenTabFilterRefreshInProgress = False
            If (MyBase.IsContentShowing = True) Then
              ' Grids load only when content is showing. The tab is still marked initialised after
              ' its filters load, even if the grids did not.
              _businessLogic.RefreshGrids_ProjectEfficiency_ByTeamMemberTab(sender:=Nothing, e:=Nothing)
            End If
            If (MyBase.IsAbortAndClose = True) Then
              ' Exit Try skips the initialised flag and everything after the Select, including
              ' ResumeDrawing, and goes straight to Finally.
              Exit Try
            End If
            Me.ProjectEfficiency_ByTeamMemberTab_IsInitialised = True

          Case "ProjectEfficiency"
            Me.IsScreenTabFilterRefreshInProgress = True
            If (ProjectEfficiencyTab_IsInitialised = False) OrElse (TAB_PROJECTEFFICIENCY_FILTER_DATA.IsValid(Me.Fields) = False) Then
              _dataBinder.RefreshTabFilters_ProjectEfficiencyTab()
            End If
            Me.IsScreenTabFilterRefreshInProgress = False
            If (MyBase.IsContentShowing = True) Then
              _businessLogic.RefreshGrids_ProjectEfficiencyTab(sender:=Nothing, e:=Nothing)
            End If
            If (MyBase.IsAbortAndClose = True) Then
              Exit Try
            End If
            Me.ProjectEfficiencyTab_IsInitialised = True

          ' This tab and ProjectQuality_ByTeamMember have no tab-level filters or initialised
          ' flag, so only their grids are refreshed.
          Case "Project_DIRKPIPerformanceByTeamMemberSummary"
            If (MyBase.IsContentShowing = True) Then
              _businessLogic.RefreshGrids_Project_DIRKPIPerformanceByTeamMemberSummaryTab(sender:=Nothing, e:=Nothing)
            End If
            If (MyBase.IsAbortAndClose = True) Then
              Exit Try
            End If

          Case "ProjectQuality_ByTeamMember"
            If (MyBase.IsContentShowing = True) Then
              _businessLogic.RefreshGrids_ProjectQuality_ByTeamMemberTab(sender:=Nothing, e:=Nothing)
            End If
            If (MyBase.IsAbortAndClose = True) Then
              Exit Try
            End If

          Case "ProjectQuality_Report"
            Me.IsScreenTabFilterRefreshInProgress = True
            ' The team role preset from spawn parameters above is already in the combo box when
            ' this check runs on the first pass.
            If (ProjectQuality_ReportTab_IsInitialised = False) OrElse (TAB_PROJECTQUALITY_REPORT_FILTER_DATA.IsValid(Me.Fields) = False) Then
              _dataBinder.RefreshTabFilters_ProjectQuality_ReportTab()
            End If
            Me.IsScreenTabFilterRefreshInProgress = False
            If (MyBase.IsContentShowing = True) Then
              _businessLogic.RefreshGrids_ProjectQuality_ReportTab(sender:=Nothing, e:=Nothing)
            End If
            If (MyBase.IsAbortAndClose = True) Then
              Exit Try
            End If
            Me.ProjectQuality_ReportTab_IsInitialised = True

        End Select

        ' Resets the filter panel scrollbars after filters may have been reloaded.
        MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        _businessLogic.RefreshState()

        SelectInitialControl()

        ' this will cause a screen spawn to create a Screen Tab (if isRefreshMenuCount is True)
        If (RENNONOR.IsRefreshMenuCount = True) Then
          ' Menu items are rebuilt only when RENNONOR.IsRefreshMenuCount is True.
          My.Forms.MainForm.RefreshMenuItems()
        End If

        ' if we are refreshing the screen then we would expect the Content Panel to be visible
        If (MyBase.IsContentShowing = True) AndAlso (WFSV.IsAutoCollapseFilterPanel = True) Then
          ' The filter panel is collapsed only when content is showing and
          ' WFSV.IsAutoCollapseFilterPanel is set. In every other case it is expanded, with the
          ' visibility passed along.
          App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
        End If

        Me.Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally

        ' Unlike Initialise, the critical error is raised only when IsNotValidation is also True.
        If (IsAbortAndClose = True) AndAlso (IsNotValidation = True) Then
          My.Forms.MainForm.ScreenCriticalError(screen:=Me)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' The layout itself is built by View.CreateScreen.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      ' All key handling is delegated to BusinessLogic.
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' Fields or Tabs may still be Nothing, for example after access was denied in Initialise, so
      ' the call is skipped then.
      If (Me.Fields IsNot Nothing) AndAlso (Me.Fields.Tabs IsNot Nothing) Then
        Me.Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If (Me.Fields IsNot Nothing) AndAlso (Me.Fields.Tabs IsNot Nothing) Then
        Me.Fields.Tabs.SelectPrevious()
      End If
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' Focus goes to InitialControl when one is set, otherwise to the first filter control.
      If (InitialControl IsNot Nothing) Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

    ''' <summary>
    ''' Walks from currentControl in the given direction, skipping controls whose TabStop is False,
    ''' and returns the first tab-stop control or Nothing. Each call adds one to currentIndex: the
    ''' first call moves it from 0 to 1, and after 50 consecutive non-tab-stop controls the 51st
    ''' call exceeds the limit and returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If (currentIndex > limit) Then
        Return Nothing
      Else
        Dim e As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        ' A Nothing result from Screen.GetNextControl is returned as is, ending the walk.
        If (e IsNot Nothing) AndAlso (e.TabStop = False) Then
          Return GetNextControl(e, isForward, currentIndex, limit)
        Else
          Return e
        End If
      End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Uses the WinForms SelectNextControl with tab-stop-only, nested and wrap enabled, so focus
      ' cycles within the content panel.
      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Starting from the collapse button and moving forward with wrap selects the first tab-stop
      ' control after it within the expanded filter panel.
      CType(MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(ctl:=Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ' replace Try/Catch statement on Screen.Visible with boolean check
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields
        Dim panel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        ' When the content panel is not found, neither its visibility nor the collapse button
        ' permission is changed.
        If (panel IsNot Nothing) Then
          panel.Visible = isVisible
          If (isVisible = True) Then
            ' The collapse button is usable only while content is visible.
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
          End If
        End If
      End With
    End Sub

#End Region

#Region " Friend Properties "

    ''' <summary>
    ''' Looks up the content panel by id on every access, so it reflects the current screen panel.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' True only when the active control of the content panel is named "CancelButton".
        Return (Me.Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Read-only pair of flags set once through the constructor.
  ''' </summary>
  Public Structure State

    Private _HasInvalidGrid As Boolean
    Private _IsNotSystem As Boolean

    Public ReadOnly Property HasInvalidGrid As Boolean
      Get
        Return _HasInvalidGrid
      End Get
    End Property

    Public ReadOnly Property IsNotSystem As Boolean
      Get
        Return _IsNotSystem
      End Get
    End Property

    Public Sub New(ByVal HasInvalidGrid As Boolean, ByVal IsNotSystem As Boolean)
      _HasInvalidGrid = HasInvalidGrid
      _IsNotSystem = IsNotSystem
    End Sub

  End Structure

  ''' <summary>
  ''' Attaches the screen's control events to BusinessLogic handlers. It holds no state of its own.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Needs Fields and BusinessLogic already created on config, which Initialise does before
    ''' constructing this class.
    ''' </summary>
    Sub New(ByVal config As Configuration)

      With config

        ' Tabs Event Handlers
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

        ' Screen Control Event Handlers
        AddHandler .Fields.ProjectQuality_Report_ExportProjectQuality_BreakdownButton.Click, AddressOf .BusinessLogic.ProjectQuality_Report_ExportProjectQuality_BreakdownButton_Click

        ' Screen Control Event Handlers (ProjectQuality_ByTeamMemberTab)
        AddHandler .Fields.ProjectQuality_ByTeamMemberRoleGrid.ButtonClick, AddressOf .BusinessLogic.ProjectQuality_ByTeamMemberRoleGrid_ButtonClick
        ' The team member role grid raises both button clicks and row double clicks, and each goes
        ' to its own handler.
        AddHandler .Fields.ProjectQuality_ByTeamMemberRoleGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectQuality_ByTeamMemberRoleGrid_RowDoubleClick

        ' FilterPanel Event Handlers
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in the team member combo box or either date picker runs the same handler
        ' as the Filter button.
        AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        ' The date pickers also report Leave separately from ValueChanged, so BusinessLogic can
        ' react when focus moves away.
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' FilterPanel ComboBox Event Handlers (ProjectEfficiency_ByTeamMemberTab)
        AddHandler .Fields.ProjectEfficiency_ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ClientIDFilterComboBox_SelectedValueChanged
        ' Client, project and team role selections on the ProjectEfficiency filters each have a
        ' separate handler.
        AddHandler .Fields.ProjectEfficiency_ProjectIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ProjectIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_TeamRoleIDFilterComboBox_SelectedValueChanged

        ' FilterPanel ComboBox Event Handlers (ProjectQuality_ReportTab)
        AddHandler .Fields.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectQuality_Report_TeamRoleIDFilterComboBox_SelectedValueChanged

      End With

    End Sub

  End Class

End Namespace
