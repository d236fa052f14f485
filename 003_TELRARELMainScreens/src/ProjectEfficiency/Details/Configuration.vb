' Sets up and drives the efficiency-hours details screen. Initialise checks the user's permission,
' creates the Fields, DataBinder, BusinessLogic, Controller and View helpers (each is given this
' configuration), then selects the default tab and initialises the view. ShowScreen clears cached
' filter selections and the four grids while events are suppressed, then calls Refresh. Refresh
' reloads main and per-tab filter options when needed, decides whether results are shown, applies
' any tab and filter values passed at spawn, refreshes the selected tab's grids and updates panel
' state. Errors in Initialise and Refresh go through SetAbortAndClose and end in a critical-error
' report.
Namespace ProjectEfficiency.Details

  Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' True only while Refresh loads a tab's filter options or writes spawn values into that tab's
    ''' combo boxes; it is set back to False straight after each such block.
    ''' </summary>
    Property IsScreenTabFilterRefreshInProgress As Boolean = False

    ''' <summary>
    ''' Each tab flag stays False until that tab's first refresh finishes without an abort. While it
    ''' is False, Refresh reloads the tab's filter options whatever their cached validity.
    ''' Initialise resets all four flags.
    ''' </summary>
    Property ProjectEfficiency_ByTeamMemberTab_IsInitialised As Boolean = False

    Property ProjectEfficiency_ByClientTab_IsInitialised As Boolean = False

    Property ProjectEfficiency_ByProjectTab_IsInitialised As Boolean = False

    Property ProjectEfficiencyTab_IsInitialised As Boolean = False

  ''' <summary>
  ''' Refresh shows results only when this is True. It is set here only when spawn parameters carry
  ''' a visible filter value, and nothing in this class resets it.
  ''' </summary>
  Property IsFilterButtonClicked As Boolean = False


    Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Declared without a type, so it is Object and member calls on it, such as GetNextControl
    ''' below, are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Compares the name of the content panel's focused control with "CancelButton", so a renamed
    ''' button would make this False.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = spawnParameters ' this needs to be done before ScreenWindow.BuildPanel(...) call

      ' Resetting every initialised flag makes the next Refresh behave as a first load: main
      ' filters reload, spawn tab selection runs and tab filters reload.
      IsInitialised = False
      ProjectEfficiency_ByTeamMemberTab_IsInitialised = False
      ProjectEfficiency_ByClientTab_IsInitialised = False
      ProjectEfficiency_ByProjectTab_IsInitialised = False
      ProjectEfficiencyTab_IsInitialised = False

      ' Clears abort state from any earlier run, so the Finally check below reflects only this
      ' run.
      ClearAbortAndClose()

      ScreenName = "ProjectEfficiency.Details"
      ScreenTitle = "Efficiency Hours"

      ' If user has Security Permission Denied exit immediately
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Project Efficiency Hours", False) = RalnoRo.WinForms.Security.PermissionType.Denied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Project Efficiency Hours"), "You do not have permission to access to this screen")
        ' This exit happens before the Try block, so an access-denied screen does not reach the
        ' critical-error report in Finally.
        Exit Sub
      End If

      Try

        ' Each helper is created only once; a repeated Initialise keeps the existing instances.
        ' View is built last, after the other helpers exist.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If

        If _dataBinder Is Nothing Then
          _dataBinder = New DataBinder(Me)
        End If

        If _businessLogic Is Nothing Then
          _businessLogic = New BusinessLogic(Me)
        End If

        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If

        ' The default tab is selected before the view initialises, so the view starts with a known
        ' selected tab.
        Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' Any abort recorded during this method, including one set inside the helpers'
        ' constructors or the view's initialisation, is reported as a critical error.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Applies its permission type to each export button, tab and filter control listed; a control
    ''' added to Fields gets no permission applied unless it is added here too.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .ExportProjectEfficiency_ByTeamMemberButton.ControlPermissions.ApplyPermissionType()
        .ExportProjectEfficiency_ByClientButton.ControlPermissions.ApplyPermissionType()
        .ExportProjectEfficiency_ByProjectButton.ControlPermissions.ApplyPermissionType()
        .ExportProjectEfficiencyButton.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByTeamMemberTab.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByClientTab.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByProjectTab.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiencyTab.ControlPermissions.ApplyPermissionType()
        .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .IsCompleteFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsNotCompleteFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .OfficeID_ServiceLineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .IsTeamMemberActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProjectEfficiency_TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' Drawing is suspended and events are suppressed while the filters and grids are cleared, so
      ' the resets below do not fire change handlers. Refresh ends with ResumeDrawing when it
      ' completes normally.
      Fields.Tabs.SuspendDrawing()
      WFSV.IsSuppressEvents = True

        ' Main filter caches are cleared; Refresh reloads them because IsInitialised is still
        ' False at that point.
        FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing

        ' Each tab's cached filter item is nulled together with its combo box selection, so stale
        ' values cannot survive into the reload.
        TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.JobTitleGroupID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
        TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.ParentUserGroupID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.SelectedValue = Nothing

        TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue = Nothing
        TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.JobTitleGroupID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
        TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ParentUserGroupID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.SelectedValue = Nothing

        TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = Nothing
        TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ByProject_ProjectIDFilterComboBox.SelectedValue = Nothing

        TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
        TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing
        TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM = Nothing
        Fields.ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue = Nothing

        ' Grid caches and grids are emptied so no results from an earlier visit show before
        ' Refresh decides whether content is visible.
        ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = Nothing
        Fields.ProjectEfficiency_ByTeamMemberGrid.Clear()

        ProjectEfficiency_ByClientGrid_DATA.CacheItem = Nothing
        Fields.ProjectEfficiency_ByClientGrid.Clear()

        ProjectEfficiency_ByProjectGrid_DATA.CacheItem = Nothing
        Fields.ProjectEfficiency_ByProjectGrid.Clear()

        ProjectEfficiencyGrid_DATA.CacheItem = Nothing
        Fields.ProjectEfficiencyGrid.Clear()

        ' Events are re-enabled before Refresh so its filter and grid updates raise events
        ' normally. IsInitialised is set only after Refresh, so that Refresh runs as a first load.
        WFSV.IsSuppressEvents = False
        Me.Refresh()
        IsInitialised = True
      End Sub

      Public Overrides Sub Refresh()

        Try
          Fields.Tabs.SuspendDrawing()

          ' (re)get MAIN FILTER PANEL options efficiently
          If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
            _dataBinder.RefreshMainFilters()
          End If

          ' abort if mandatory filters are missing
          If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
            ' Example: opening from the menu with no spawn call value on the first refresh gives
            ' IsInitialised False and HasSpawnCallValue False, so content is hidden and only the
            ' filters show.
            IsContentShowing = False
            Fields.Tabs.SelectDefaultTab(False)

          Else
                ' A visible filter value in the spawn call counts as a filter button click, so a
                ' screen spawned that way shows results at once.
                If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If
                ' only show search results when filter button is clicked
                IsContentShowing = IsFilterButtonClicked
            End If


          ' Also sets the permission of the filter panel collapse button, through
          ' SetContentPanelVisibility.
          SetContentPanelVisibility(IsContentShowing)

          ' The three spawn blocks run only on the first refresh. They select the requested tab so
          ' the Select Case below refreshes that tab rather than the default.
          If Not IsInitialised AndAlso SpawnParameters.IsProjectEfficiency_ByClientTab Then
            Fields.Tabs.SelectTab("ProjectEfficiency_ByClient")
            IsScreenTabFilterRefreshInProgress = True
            IsScreenTabFilterRefreshInProgress = False
          End If

          If Not IsInitialised AndAlso SpawnParameters.IsProjectEfficiency_ByProjectTab Then
            Fields.Tabs.SelectTab("ProjectEfficiency_ByProject")
            IsScreenTabFilterRefreshInProgress = True
            ' Each spawn value is written to its combo box only when it is supplied, with the
            ' in-progress flag raised.
            If SpawnParameters.ProjectEfficiency_ByProject_ClientID.HasValue
              Fields.ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = SpawnParameters.ProjectEfficiency_ByProject_ClientID
            End If
            IsScreenTabFilterRefreshInProgress = False
          End If

          If Not IsInitialised AndAlso SpawnParameters.IsProjectEfficiencyTab Then
            Fields.Tabs.SelectTab("ProjectEfficiency")
            IsScreenTabFilterRefreshInProgress = True
            If SpawnParameters.ProjectEfficiency_ClientID.HasValue
              Fields.ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = SpawnParameters.ProjectEfficiency_ClientID
            End If
            If SpawnParameters.ProjectEfficiency_ProjectID.HasValue
              Fields.ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = SpawnParameters.ProjectEfficiency_ProjectID
            End If
            If SpawnParameters.ProjectEfficiency_TeamRoleID.HasValue
              Fields.ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue = SpawnParameters.ProjectEfficiency_TeamRoleID
            End If
            IsScreenTabFilterRefreshInProgress = False
          End If


          ' Only the selected tab is refreshed. Its filters reload when the tab is not yet
          ' initialised or its cached filter data is invalid, and its grids reload only when
          ' content is showing.
          Select Case Fields.Tabs.SelectedTab
            Case "ProjectEfficiency_ByTeamMember"
              IsScreenTabFilterRefreshInProgress = True
                If Not ProjectEfficiency_ByTeamMemberTab_IsInitialised OrElse Not TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.IsValid(Fields) Then
                  _dataBinder.RefreshTabFilters_ProjectEfficiency_ByTeamMemberTab()
                End If
                IsScreenTabFilterRefreshInProgress = False
                If IsContentShowing Then
                  _businessLogic.RefreshGrids_ProjectEfficiency_ByTeamMemberTab(Nothing, Nothing)
                End If
                ' Exit Sub still runs Finally, which reports the critical error; the tab flag
                ' stays False so the next refresh reloads that tab's filters.
                If IsAbortAndClose Then
                  Exit Sub
                Else
                  ProjectEfficiency_ByTeamMemberTab_IsInitialised = True
                End If
            Case "ProjectEfficiency_ByClient"
              IsScreenTabFilterRefreshInProgress = True
                If Not ProjectEfficiency_ByClientTab_IsInitialised OrElse Not TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.IsValid(Fields) Then
                  _dataBinder.RefreshTabFilters_ProjectEfficiency_ByClientTab()
                End If
                IsScreenTabFilterRefreshInProgress = False
                If IsContentShowing Then
                  _businessLogic.RefreshGrids_ProjectEfficiency_ByClientTab(Nothing, Nothing)
                End If
                If IsAbortAndClose Then
                Exit Sub
                Else
                    ProjectEfficiency_ByClientTab_IsInitialised = True
                End If
            Case "ProjectEfficiency_ByProject"
              IsScreenTabFilterRefreshInProgress = True
                If Not ProjectEfficiency_ByProjectTab_IsInitialised OrElse Not TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.IsValid(Fields) Then
                _dataBinder.RefreshTabFilters_ProjectEfficiency_ByProjectTab()
                End If
                IsScreenTabFilterRefreshInProgress = False
                If IsContentShowing Then
                  _businessLogic.RefreshGrids_ProjectEfficiency_ByProjectTab(Nothing, Nothing)
                End If
                If IsAbortAndClose Then
                  Exit Sub
                Else
                    ProjectEfficiency_ByProjectTab_IsInitialised = True
                End If
            Case "ProjectEfficiency"
              IsScreenTabFilterRefreshInProgress = True
                If Not ProjectEfficiencyTab_IsInitialised OrElse Not TAB_PROJECTEFFICIENCY_FILTER_DATA.IsValid(Fields) Then
                _dataBinder.RefreshTabFilters_ProjectEfficiencyTab()
                End If
                IsScreenTabFilterRefreshInProgress = False
                If IsContentShowing Then
                  _businessLogic.RefreshGrids_ProjectEfficiencyTab(Nothing, Nothing)
                End If
                If IsAbortAndClose Then
                  Exit Sub
                Else
                    ProjectEfficiencyTab_IsInitialised = True
                End If
          End Select

          ' avoid scrollbar when coming back to this screen
          ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

          ' State is refreshed after the grids so it reflects the newly loaded data, and focus is
          ' placed only after that.
          _businessLogic.RefreshState()
          SelectInitialControl()

          If RENNONOR.IsRefreshMenuCount Then
            MainForm.RefreshMenuItems()
          End If

          ' The filter panel collapses only when results are showing and the auto-collapse setting
          ' is on; otherwise it is expanded. Both calls receive the visibility flag.
          If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
            App.MainForm.CollapseFilterPanel(IsContentShowing)
          Else
            App.MainForm.ExpandFilterPanel(IsContentShowing)
          End If

          Fields.Tabs.ResumeDrawing()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
          SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
          SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
          ' Unlike Initialise, a critical error is reported here only when IsNotValidation is also
          ' True.
          If IsAbortAndClose AndAlso IsNotValidation Then
            MainForm.ScreenCriticalError(Me)
          End If
        End Try

      End Sub

      Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        GetScreenView = _view.CreateScreen()
      End Function

      Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
      End Sub

      Public Overrides Sub SelectNext()
        ' Fields and its tabs are Nothing until Initialise creates them, so tab navigation does
        ' nothing before then.
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
          Fields.Tabs.SelectNext()
        End If
      End Sub

      Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
          Fields.Tabs.SelectPrevious()
        End If
      End Sub

      ''' <summary>
      ''' Focuses and selects InitialControl when it is set; otherwise falls back to the first
      ''' filter control.
      ''' </summary>
      Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
          InitialControl.Focus()
          InitialControl.Select()
        Else
          SelectFirstFilter()
        End If
      End Sub

      ''' <summary>
      ''' Walks tab order from currentControl and skips controls whose TabStop is False by calling
      ''' itself. Recursive calls always search forward. Each call raises currentIndex, so with the
      ''' default limit of 50 the 51st call returns Nothing instead of recursing further.
      ''' </summary>
      Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If (currentIndex > limit) Then
          GetNextControl = Nothing
        Else
          GetNextControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
          If GetNextControl IsNot Nothing AndAlso Not GetNextControl.TabStop Then
            GetNextControl = GetNextControl(GetNextControl, True, currentIndex, limit)
          End If
        End If
      End Function

      Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Moves focus in the content panel to the next tab-stop control, including nested
        ' controls, wrapping at the end.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
      End Sub

      Friend Sub SelectFirstFilter()
        ' Starting just after the collapse button, selects the next tab-stop control in the
        ' expanded filter panel, searching nested controls and wrapping.
        CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
      End Sub

      Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields
          ' The content panel is looked up from the main form's dock; if it is not found, neither
          ' its visibility nor the button permission changes.
          Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
          If contentPanel IsNot Nothing Then
            contentPanel.Visible = isVisible
            ' The collapse button's modal permission is Allowed only while content is visible and
            ' Denied otherwise.
            If isVisible Then
              .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed
            Else
              .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
            End If
          End If
        End With
      End Sub

    End Class

    ''' <summary>
    ''' Holds one read-only flag set through the constructor; _HasInvalidGrid is the backing field
    ''' Visual Basic creates for the auto-implemented property.
    ''' </summary>
    Public Structure State
      ReadOnly Property HasInvalidGrid As Boolean

      Public Sub New(HasInvalidGrid As Boolean)
        _HasInvalidGrid = HasInvalidGrid
      End Sub
    End Structure

End Namespace
