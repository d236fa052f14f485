' Holds the setup and refresh cycle for the Timesheet Compliance screen. Initialise checks the
' "Timesheet Compliance" permission, then creates the fields, data binder, business logic,
' controller and view, each given this configuration. It then selects the default tab and
' initialises the view. ShowScreen clears cached filter and grid data while events are suppressed,
' calls Refresh, and only then marks the screen initialised. Refresh reloads filters as needed,
' decides whether content is shown, and loads the selected tab's grids, then updates state, focus,
' menu counts and the filter panel. Errors in Initialise or Refresh set abort-and-close and report
' a critical screen error.
#Region "Imports"

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings

#End Region

Namespace TimesheetKPI.Details
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
#Region "Declarations"

        ''' <summary>
        ''' Each collaborator is created in Initialise only when still Nothing, so a repeat
        ''' Initialise keeps the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region "Properties"

        ''' <summary>
        ''' Set True only while Refresh reloads the TimesheetKPI tab filters, then set back to
        ''' False.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Cleared by Initialise and set True after a TimesheetKPI tab refresh that did not abort,
        ''' so later refreshes reload that tab's filters only when they are invalid.
        ''' </summary>
        Public Property TimesheetKPITab_IsInitialised As Boolean = False
        ''' <summary>
        ''' When filters are valid, this decides whether content is shown; Refresh forces it True
        ''' when the spawn parameters carry a visible filter spawn call.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Looks up the content panel by id on every access; typed Object, so ActiveControl,
        ''' GetNextControl and SelectNextControl are resolved late.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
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

        ''' <summary>
        ''' Casts the base class field store to this screen's Fields type; it is Nothing until
        ''' Initialise assigns it.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the content panel's focused control is named CancelButton.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' Refresh reads the spawn-call flags from these parameters to pick content visibility
            ' and the starting tab.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Both flags are cleared so the next Refresh treats the screen and the TimesheetKPI
            ' tab as fresh and reloads their filters.
            IsInitialised = False
            TimesheetKPITab_IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "TimesheetKPI.Details"
            ScreenTitle = "Timesheet Compliance"

            ' Users with AccessDenied stop here, before any collaborator is created.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Timesheet Compliance", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Timesheet Compliance"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                _fields = If(_fields, New Fields(Me))
                _dataBinder = If(_dataBinder, New DataBinder(Me))
                _businessLogic = If(_businessLogic, New BusinessLogic(Me))
                _controller = If(_controller, New Controller(Me))
                _view = If(_view, New View(Me))

                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch ex As Structures.ScreenDataException
                ' Screen data errors pass their parameter text and user message along; any other
                ' exception is reported with only the exception.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs after either failure path and hands the screen to the main form's critical
                ' error handling.
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ExportTimesheetKPI_SummaryButton.ControlPermissions.ApplyPermissionType()
                .ExportTimesheetKPIButton.ControlPermissions.ApplyPermissionType()

                .TimesheetKPI_SummaryTab.ControlPermissions.ApplyPermissionType()
                .TimesheetKPITab.ControlPermissions.ApplyPermissionType()

                .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .JobTitleGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ParentUserGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .TimesheetKPI_IsMissingHoursFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Drawing stays suspended until the end of the Refresh call below, which resumes it.
            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed so that unchecking the checkbox and clearing the grids fires
            ' no handlers.
            WFSV.IsSuppressEvents = True

            ' Cached filter and grid items are dropped so nothing from an earlier showing is
            ' reused.
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM = Nothing

            Fields.TimesheetKPI_IsMissingHoursFilterCheckBox.IsChecked = False

            TimesheetKPI_SummaryGrid_DATA.CacheItem = Nothing
            Fields.TimesheetKPI_SummaryGrid.Clear()
            TimesheetKPIGrid_DATA.CacheItem = Nothing
            Fields.TimesheetKPIGrid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()
            ' Set only after Refresh, so the first Refresh runs uninitialised: main filters reload
            ' and, without a spawn call, content stays hidden on the default tab.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                'RefreshMainFilters - Fill Main Filters Data if not filled before, or changed
                If IsInitialised = False OrElse
                   _dataBinder.IsDirty = True OrElse
                   FILTER_PANEL_DATA.IsValid(Fields) = False Then
                    _dataBinder.RefreshMainFilters()
                End If

                'Check for isVisibleSpawnCall, and Main Filter is not valid:Main Filter is not valid, and there is no SpawnCall -> Select Detault Tab;
                If _dataBinder.Filters_IsValid() = False OrElse (SpawnParameters.HasSpawnCallValue = False AndAlso IsInitialised = False) Then
                    ' Example: filters valid, screen already initialised, no visible filter spawn
                    ' call and filter button not clicked gives IsContentShowing False, which hides
                    ' the content panel.
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    'Has Visible Filter Spawn Call to expand - Set IsFilterButtonClicked to True 
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If
                    IsContentShowing = IsFilterButtonClicked
                End If
                ' This also switches the filter panel collapse button between Write and
                ' AccessDenied.
                SetContentPanelVisibility(IsContentShowing)

                'Select tabs according to SpawnCalls
                If Not IsInitialised Then
                    ' Only on the first refresh can a spawn call switch from the default tab to
                    ' the TimesheetKPI tab.
                    If SpawnParameters.IsTimesheetKPITab Then
                        Fields.Tabs.SelectTab("TimesheetKPI")
                        IsScreenTabFilterRefreshInProgress = True
                        IsScreenTabFilterRefreshInProgress = False
                    End If
                End If

                'RefreshTabFilters - for all Tabs with IsInitialized = False, not filled before, or changed
                Select Case Fields.Tabs.SelectedTab
                    Case "TimesheetKPI_Summary"
                        ' The summary tab has no separate filter refresh; its grids load only
                        ' while content is shown.
                        If IsContentShowing Then _businessLogic.RefreshGrids_TimesheetKPI_SummaryTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub             'if error in data -> exit
                    Case "TimesheetKPI"
                        IsScreenTabFilterRefreshInProgress = True
                        ' Tab filters reload on the first visit to this tab or when the cached tab
                        ' filter data no longer matches the fields.
                        If TimesheetKPITab_IsInitialised = False OrElse
                            Not TAB_TIMESHEETKPI_FILTER_DATA.IsValid(Fields) Then
                            _dataBinder.RefreshTabFilters_TimesheetKPITab()
                        End If
                        IsScreenTabFilterRefreshInProgress = False
                        If IsContentShowing Then _businessLogic.RefreshGrids_TimesheetKPITab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub             'if error in data -> exit
                        ' Not reached after an abort, so a failed load retries the tab filters on
                        ' the next refresh.
                        TimesheetKPITab_IsInitialised = True

                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                _businessLogic.RefreshState()

                SelectInitialControl()

                'Update Menu Count
                If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

                'Auto Collapse Panel, if Select from MenuTree -> auto
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' The filter panel collapses only when content is shown and the user setting
                    ' asks for auto collapse; otherwise it is expanded.
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, the critical error here also depends on IsNotValidation.
                If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards against calls made before Initialise has created Fields.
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

            ' Falls back to the first filter when no initial control is set.
            If InitialControl IsNot Nothing Then

                'SetFocus
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        'Get Next Control
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' Counts nested calls and gives up with Nothing past the limit. Example: with the
            ' default limit of 50, the first call raises currentIndex to 1 and the 51st nested
            ' call returns Nothing.
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = _
                 Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            'If nextControl is not null
            If nextControl IsNot Nothing Then
                'If not tabstop then recursively call function
                If Not nextControl.TabStop Then Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
                ' Non-tab-stop controls are skipped by recursing from the skipped control, so only
                ' a tab-stop control is returned.
                Return nextControl
            End If
            Return Nothing
        End Function

        'Select Next Control
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Unlike GetNextControl, this relies on the container's own tab-stop filtering and
            ' wraps past the last control.
            Screen.SelectNextControl(ctl:=currentControl,
                                         forward:=isForward,
                                         tabStopOnly:=True,
                                         nested:=True,
                                         wrap:=True)
        End Sub
        Friend Sub SelectFirstFilter()
            ' Moves focus to the first tab-stop control after the collapse button inside the
            ' expanded filter panel.
            DirectCast(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                ' The panel is looked up in the main form's dock; if it is missing, neither the
                ' visibility nor the collapse button changes.
                Dim contentParentLayoutPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If contentParentLayoutPanel IsNot Nothing Then
                    contentParentLayoutPanel.Visible = isVisible

                    If isVisible Then
                        ' The collapse button is usable only while content is visible.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

    End Class
End Namespace
