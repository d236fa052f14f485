' Runs one report screen with two tabs: a summary tab and a per-team-member tab, each with a grid
' over a shared filter panel. Initialise checks the user's permission, then builds the Fields,
' DataBinder, BusinessLogic, Controller and View helpers, each given this configuration.
' ShowScreen drops cached filter and grid data with events suppressed, then calls Refresh. Refresh
' reloads filters when needed, decides whether content is shown, refreshes only the selected tab's
' grid and sets the filter panel's state. Failures go through SetAbortAndClose and are reported by
' MainForm.ScreenCriticalError.
Namespace Project_DIRKPIPerformanceByTeamMember.Details
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each helper is created only when still Nothing, so calling Initialise again reuses the same
    ''' instances and their wired handlers.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Sub New()
    End Sub

#Region "Global declarations"
    ''' <summary>
    ''' True only while Refresh reloads the team-member tab's own filters.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

    ''' <summary>
    ''' Reset by Initialise and set by Refresh only after that tab's grid refresh finishes without
    ''' abort, so the tab's filters are reloaded on its first visit.
    ''' </summary>
    Public Property Project_DIRKPIPerformanceByTeamMemberTab_IsInitialised As Boolean = False


    ''' <summary>
    ''' Starts True; when filters are valid Refresh copies it into IsContentShowing, so content
    ''' shows by default.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True

#End Region

#Region "Spawn parameters"
    Public Property SpawnParameters As SpawnParameters


#End Region

#Region "Accessors"
    ''' <summary>
    ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl below are resolved
    ''' late-bound on the content panel.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    Friend Overloads ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control's name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
#End Region

#Region "Initialisation methods"

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Both flags go False so the coming Refresh takes its first-load paths: main filters
        ' reloaded, spawn tab honoured, tab filters reloaded.
        IsInitialised = False
        Project_DIRKPIPerformanceByTeamMemberTab_IsInitialised = False

        ' Clears any earlier abort so the Finally check below reflects only this run.
        ClearAbortAndClose()
        ScreenName = "Project_DIRKPIPerformanceByTeamMember.Details"
        ScreenTitle = "DIR By Team Member"

        ' The check comes before any helper is built; on denial Exit Sub leaves the method before
        ' the Try, so neither helpers nor the view are created.
        If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Days In Role By Team Member", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Days In Role By Team Member"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try
            ' Controller wires handlers onto Fields and BusinessLogic members through the
            ' accessors, so both must exist before it is constructed.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Each listed control applies its own permission type; a control left out of this list keeps
    ''' its default.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields

            .ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton.ControlPermissions.ApplyPermissionType()
            .ExportProject_DIRKPIPerformanceByTeamMemberButton.ControlPermissions.ApplyPermissionType()

            .Project_DIRKPIPerformanceByTeamMemberSummaryTab.ControlPermissions.ApplyPermissionType()
            .Project_DIRKPIPerformanceByTeamMemberTab.ControlPermissions.ApplyPermissionType()

            .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .JobTitleGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ParentUserGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .WorkflowTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .HasNoParentProjectFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsTeamMemberActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()
        ' With events suppressed, clearing the combo box and grids does not trigger the change
        ' handlers wired by Controller.
        Settings.WFSV.IsSuppressEvents = True

        ' Dropping the cached filter items forces later filter loads to fetch fresh data.
        FILTER_PANEL_DATA.TeamRoleID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = Nothing

        TAB_PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBER_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM = Nothing

        Fields.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.SelectedValue = Nothing

        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = Nothing
        Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.Clear()
        Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = Nothing
        Fields.Project_DIRKPIPerformanceByTeamMemberGrid.Clear()

        Settings.WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here after Initialise, so this Refresh runs the first-load
        ' branches; it becomes True only afterwards.
        Me.Refresh()

        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            ' Main filters reload on first load, when the binder reports changes, or when the
            ' cached filter data no longer matches Fields.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

            ' Invalid filters hide the content and return to the default tab without touching the
            ' grids.
            If Not _dataBinder.Filters_IsValid() Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                ' Example: a first refresh spawned with a visible filter value and valid filters
                ' forces IsFilterButtonClicked to True, so content shows straight away.
                If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                IsContentShowing = IsFilterButtonClicked
            End If

            Me.SetContentPanelVisibility(IsContentShowing)

            ' A spawn request for the team-member tab is applied only on first load; later
            ' refreshes keep the user's current tab.
            If Not Me.IsInitialised Then
                If SpawnParameters.IsProject_DIRKPIPerformanceByTeamMemberTab Then
                    Fields.Tabs.SelectTab("Project_DIRKPIPerformanceByTeamMember")

                    IsScreenTabFilterRefreshInProgress = True
                    IsScreenTabFilterRefreshInProgress = False
                End If
            End If

            ' Only the selected tab's grid is refreshed, and only when content is showing; the
            ' other tab waits until it is selected.
            Select Case Fields.Tabs.SelectedTab
                Case "Project_DIRKPIPerformanceByTeamMemberSummary"
                    If Me.IsContentShowing Then _businessLogic.RefreshGrids_Project_DIRKPIPerformanceByTeamMemberSummaryTab(Nothing, Nothing)
                    If IsAbortAndClose Then Exit Sub

                Case "Project_DIRKPIPerformanceByTeamMember"
                    IsScreenTabFilterRefreshInProgress = True
                    ' The tab's filters reload on its first visit or when their cached data is out
                    ' of date.
                    If Not Project_DIRKPIPerformanceByTeamMemberTab_IsInitialised OrElse Not TAB_PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBER_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_Project_DIRKPIPerformanceByTeamMemberTab()
                    IsScreenTabFilterRefreshInProgress = False
                    If Me.IsContentShowing Then _businessLogic.RefreshGrids_Project_DIRKPIPerformanceByTeamMemberTab(Nothing, Nothing)
                    If IsAbortAndClose Then Exit Sub
                    Project_DIRKPIPerformanceByTeamMemberTab_IsInitialised = True

            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content shows and auto-collapse is enabled;
            ' otherwise it is expanded.
            If Me.IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' The error is reported only when the abort is not a validation one.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.[Select]()
        Else
            SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Skips controls without TabStop by recursing. currentIndex counts the calls: with limit 50,
    ''' the 51st call returns Nothing, so at most 50 lookups run.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, True, currentIndex, limit)
        Else
            Return nextControl
        End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' With wrap True, moving past the last tab-stop control continues from the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starting after the collapse button puts focus on the first tab-stop control that follows
        ' it in the expanded filter panel.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Does nothing if the main form's dock has no content panel. While content is hidden the
    ''' collapse button is denied, so the filter panel cannot be collapsed over an empty screen.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            Dim layoutPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If layoutPanel IsNot Nothing Then
                layoutPanel.Visible = isVisible
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If
        End With
    End Sub

#End Region
End Class
End Namespace
