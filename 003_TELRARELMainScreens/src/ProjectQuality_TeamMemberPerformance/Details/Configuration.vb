' Drives the lifecycle of the QA Performance screen. Initialise checks the "QA Reporting"
' permission and builds the Fields, DataBinder, BusinessLogic, Controller and View helpers, each
' of which receives this object. ShowScreen clears cached filter and grid data, then calls
' Refresh. Refresh rebuilds filters when needed, decides whether the content panel shows, and
' reloads only the grids of whichever of the three tabs is selected; it then updates state, focus,
' menu counts and the filter panel. IsInitialised stays False until the first Refresh inside
' ShowScreen ends, so spawn-driven tab selection happens only on first load, and every failure
' goes through SetAbortAndClose.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace ProjectQuality_TeamMemberPerformance.Details
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
        ''' <summary>
        ''' Helper objects created in Initialise only when missing and reused on later calls; each
        ''' is given this Configuration in its constructor.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Set True around tab-filter rebuilds and the spawned team-role assignment in Refresh, and
        ''' back to False right after.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Both tab flags are reset in Initialise and set True in Refresh only after that tab's
        ''' filters and grids load without an abort; while a flag is False, its tab's filters are
        ''' rebuilt on each visit.
        ''' </summary>
        Public Property ProjectQuality_ByTeamMemberRoleTab_IsInitialised As Boolean = False
        Public Property ProjectQuality_ReportTab_IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True, so content shows as soon as the filters are valid; Refresh copies this
        ''' value into IsContentShowing.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        ''' <summary>
        ''' Filled in Initialise by casting the base interface; Refresh reads it only on first load
        ''' to pick a tab and preselect a team role.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Properties"

#Region "Friend Properties"

        ''' <summary>
        ''' Returned as Object, so members used on it, such as ActiveControl and GetNextControl, are
        ''' bound late at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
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

        ''' <summary>
        ''' Casts the base class's _fields, which Initialise fills with a Fields instance.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control on the content panel is named "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
#End Region

#End Region

#Region "Methods"

#Region "Overrides"

        ''' <summary>
        ''' Resets the initialisation flags and abort state, then turns the user away if the QA
        ''' Reporting permission is AccessDenied, leaving before any helper is built.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            IsInitialised = False
            ProjectQuality_ByTeamMemberRoleTab_IsInitialised = False
            ProjectQuality_ReportTab_IsInitialised = False

            ClearAbortAndClose()

            ScreenName = "ProjectQuality_TeamMemberPerformance.Details"
            ScreenTitle = "QA Performance"

            If WFSV.CurrentUser.SecurityContext.GetPermissionType("QA Reporting", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "QA Reporting"), "You do not have permission to access to this screen", "Initialise") : Exit Sub
            End If

            Try

                ' Order matters: Controller's constructor reads Fields and BusinessLogic to wire
                ' events, so both must exist first; View comes last and is initialised after the
                ' default tab is chosen. Because each helper is created only when missing, a
                ' second Initialise keeps the existing instances and does not wire handlers twice.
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

                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch e As TELRAREL.Common.Structures.ScreenDataException
                ' Screen data errors pass their own message, parameter text and user message,
                ' while the general catch below passes none of these.
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing, _
                    "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\Configuration.vb", "Initialise"
                )

            Catch e As Exception
                SetAbortAndClose(e, Nothing, Nothing, Nothing, Nothing, _
                    "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\Configuration.vb", "Initialise"
                )

            Finally
                ' Runs after either catch has set the abort flag, so the main form learns of the
                ' critical error without the exception escaping.
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the designer-set permissions to the three export buttons, the three tabs, the
        ''' two date pickers and the six filter combo boxes.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                '-- Apply initial control permissions set on the Screen designer
                .ExportProjectQuality_ByTeamMemberButton.ControlPermissions.ApplyPermissionType()
                .ExportProjectQuality_ByTeamRoleButton.ControlPermissions.ApplyPermissionType()
                .ExportProjectQuality_TeamMemberBreakdownButton.ControlPermissions.ApplyPermissionType()
                .ProjectQuality_ByTeamMemberTab.ControlPermissions.ApplyPermissionType()
                .ProjectQuality_ByTeamMemberRoleTab.ControlPermissions.ApplyPermissionType()
                .ProjectQuality_ReportTab.ControlPermissions.ApplyPermissionType()
                .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .JobTitleGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ParentUserGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProjectQuality_Report_TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()

            ' Cache items and combo selections are cleared while WFSV.IsSuppressEvents is True,
            ' and the flag is set back to False before Refresh runs.
            WFSV.IsSuppressEvents = True

            '-- Initialise Cache Items
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            TAB_PROJECTQUALITY_BYTEAMMEMBERROLE_FILTER_DATA.TeamRoleID_CACHEITEM = Nothing
            Fields.ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.SelectedValue = Nothing
            TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM = Nothing
            Fields.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = Nothing

            ' Each grid's cached data and displayed rows are cleared, so Refresh reloads whatever
            ' the selected tab shows.
            ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = Nothing
            Fields.ProjectQuality_ByTeamMemberGrid.Clear()
            ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = Nothing
            Fields.ProjectQuality_ByTeamMemberRoleGrid.Clear()
            ProjectQuality_ReportGrid_DATA.CacheItem = Nothing
            Fields.ProjectQuality_ReportGrid.Clear()

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, because Initialise set it, so Refresh takes its
            ' first-load branches; it becomes True only afterwards.
            Refresh()

            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try
                '--- Suspend any Layout
                Fields.Tabs.SuspendDrawing()

                ' Main filters are rebuilt on first load, when the data binder is dirty, or when
                ' the filter panel data fails validation.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                '--- If all mandatory filters do not contain values, Hide/Show relevant filters (Default filter panel)
                If Not _dataBinder.Filters_IsValid() Then
                    ' With mandatory filters missing, content is hidden and the default tab is
                    ' selected, whatever IsFilterButtonClicked holds.
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else

                    '--- On first load, a spawn call with visible filter values shows the content
                    If Not IsInitialised Then
                        ' Example: on first load, a spawn carrying visible filter values forces
                        ' IsFilterButtonClicked to True, so content shows even if the flag had
                        ' been False.
                        If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                            IsFilterButtonClicked = True
                        End If
                    End If

                    IsContentShowing = IsFilterButtonClicked

                End If

                ' Applied for both outcomes, so the content panel and the collapse button
                ' permission always follow IsContentShowing.
                SetContentPanelVisibility(IsContentShowing)


                ' On first load only, spawn parameters may switch to one of the other two tabs
                ' before the per-tab refresh below; the report tab also takes a spawned team role
                ' when one has a value.
                If Not IsInitialised Then
                    If SpawnParameters.IsProjectQuality_ByTeamMemberRoleTab Then
                        Fields.Tabs.SelectTab("ProjectQuality_ByTeamMemberRole")
                        IsScreenTabFilterRefreshInProgress = True
                        IsScreenTabFilterRefreshInProgress = False
                    End If
                End If

                If Not IsInitialised Then
                    If SpawnParameters.IsProjectQuality_ReportTab Then
                        Fields.Tabs.SelectTab("ProjectQuality_Report")
                        IsScreenTabFilterRefreshInProgress = True
                        If SpawnParameters.ProjectQuality_Report_TeamRoleID.HasValue Then
                            ' This assignment is made while IsScreenTabFilterRefreshInProgress is
                            ' True.
                            Fields.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = SpawnParameters.ProjectQuality_Report_TeamRoleID
                        End If
                        IsScreenTabFilterRefreshInProgress = False
                    End If
                End If

                '--- Refresh Specific Active Tabs
                Select Case Fields.Tabs.SelectedTab

                    ' Only the selected tab is refreshed. This tab has no filters of its own, so
                    ' only its grids load, and only while content is showing.
                    Case "ProjectQuality_ByTeamMember"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_ProjectQuality_ByTeamMemberTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then Exit Sub

                    Case "ProjectQuality_ByTeamMemberRole"
                        IsScreenTabFilterRefreshInProgress = True
                        ' Tab filters are rebuilt on the first visit after Initialise or when the
                        ' tab's filter data fails validation; otherwise the current selections are
                        ' kept.
                        If Not ProjectQuality_ByTeamMemberRoleTab_IsInitialised OrElse Not TAB_PROJECTQUALITY_BYTEAMMEMBERROLE_FILTER_DATA.IsValid(Fields) Then
                            _dataBinder.RefreshTabFilters_ProjectQuality_ByTeamMemberRoleTab()
                        End If
                        IsScreenTabFilterRefreshInProgress = False
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_ProjectQuality_ByTeamMemberRoleTab(Nothing, Nothing)
                        End If
                        ' An abort during the grid load leaves the Sub with the tab flag still
                        ' False; the Finally block still runs.
                        If IsAbortAndClose Then Exit Sub
                        ProjectQuality_ByTeamMemberRoleTab_IsInitialised = True

                    Case "ProjectQuality_Report"
                        IsScreenTabFilterRefreshInProgress = True
                        If Not ProjectQuality_ReportTab_IsInitialised OrElse Not TAB_PROJECTQUALITY_REPORT_FILTER_DATA.IsValid(Fields) Then
                            _dataBinder.RefreshTabFilters_ProjectQuality_ReportTab()
                        End If
                        IsScreenTabFilterRefreshInProgress = False
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_ProjectQuality_ReportTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then Exit Sub
                        ' Marked initialised only after a load that did not abort, so a later
                        ' visit skips the filter rebuild while the filters remain valid.
                        ProjectQuality_ReportTab_IsInitialised = True

                End Select

                '-- Scroll the filter panel to the top
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                '--- Refresh all States
                _businessLogic.RefreshState()

                '--- Set Initial Control
                SelectInitialControl()

                '-- Refresh Menu Items with updated Group Count
                If RENNONOR.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

                '-- Check for Actioning of Collapsing the Filter
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' Collapses only when content is showing and WFSV.IsAutoCollapseFilterPanel is
                    ' set; every other case expands the panel, and both calls receive
                    ' IsContentShowing.
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                '--- Resume any Layout
                Fields.Tabs.ResumeDrawing()

            Catch e As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing, _
                    "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\Configuration.vb", "Refresh"
                )

            Catch e As Exception
                SetAbortAndClose(e, Nothing, Nothing, Nothing, Nothing, _
                    "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality_TeamMemberPerformance\ProjectQuality_TeamMemberPerformance.Details\Configuration.vb", "Refresh"
                )

            Finally
                ' Unlike in Initialise, the critical error is raised only when IsNotValidation is
                ' also True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Relies on Initialise having created _view.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            ' Key handling is passed straight to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards calls made before Initialise built Fields, or after Initialise left early on
            ' denied access.
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
            Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
            Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Focuses and selects InitialControl when one is set; otherwise focus falls back to the
        ''' first filter control.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub
#End Region

#Region "Friends"

        ''' <summary>
        ''' Walks the tab order from currentControl with repeated Screen.GetNextControl calls,
        ''' skipping controls whose TabStop is False. It returns the first tab stop found, or
        ''' Nothing when the walk runs out. currentIndex counts calls: starting from 0, call k sees
        ''' currentIndex k, so with the default limit at most 50 lookups happen, and if all 50 find
        ''' only non-tab-stop controls, the 51st call returns Nothing.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)
            If Not ctl Is Nothing AndAlso Not ctl.TabStop Then
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            Else
                Return ctl
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' The three True arguments make WinForms consider only tab stops, include nested
            ' children and wrap around at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starts after FilterPanelCollapseButton in the expanded filter panel, so focus lands
            ' on the next tab stop after that button, wrapping around if needed.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                ' The panel is found through the main form's dock; if it is missing, neither its
                ' visibility nor the collapse button permission changes.
                Dim panel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If Not panel Is Nothing Then
                    panel.Visible = isVisible
                    If isVisible Then
                        ' The collapse button gets FullControl only while content is visible, and
                        ' AccessDenied while it is hidden.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub
#End Region

#End Region

    End Class
End Namespace
