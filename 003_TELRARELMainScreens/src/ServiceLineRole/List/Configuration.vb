' Builds and drives one list screen. Initialise checks the "Project Data Admin" permission, then
' creates Fields, DataBinder, BusinessLogic, Controller and View, passing itself to each so they
' share this object's state. ShowScreen clears the filter caches and grid data, then calls
' Refresh, and only after that marks the screen initialised, so the first Refresh always
' repopulates the main filters. Refresh decides from filter validity and IsFilterButtonClicked
' whether the content panel shows, reloads the grid tab, and sets focus and the filter panel
' state. Errors in Initialise or Refresh go through SetAbortAndClose and are reported with
' ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base

Namespace ServiceLineRole.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each collaborator is built only while still Nothing, so later Initialise calls reuse the
        ''' existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Refresh copies this into IsContentShowing whenever the filters are valid, so starting at
        ''' True lets the content show on the first valid refresh.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Declared without a type, so it returns Object and calls made on it, such as
        ''' ActiveControl and GetNextControl, are late bound.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
        ''' Shadows the base member so callers get the screen's own Fields type; it stays Nothing
        ''' until Initialise has run.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' The match is on the control's Name, so it depends on the cancel control being named
        ''' exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            ' Resetting this makes the next Refresh act as a first refresh: the main filters are
            ' reloaded and the spawn parameters are checked.
            Me.IsInitialised = False

            ' Clears the abort state from any earlier run, so the Finally block reacts only to
            ' failures in this call.
            ClearAbortAndClose()

            ScreenName = "ServiceLineRole.List"
            ScreenTitle = "In Role KPI"

            ' The check runs before any collaborator is built; a denied user leaves before the Try
            ' block, so the Finally block does not run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Project Data Admin") = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Project Data Admin"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' Order matters: the Controller constructor attaches Fields events to
                ' BusinessLogic handlers, so Fields and BusinessLogic must exist before it is
                ' created.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' Clear any tab selection and ensure only Default Tab is visible - hidden until Filter button clicked
                Fields.Tabs.SelectDefaultTab(True)

                ' Runs last, once every collaborator the view may reach through this object
                ' exists.
                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on to the abort
                ' handling, while other exceptions pass only the exception.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If Me.IsAbortAndClose Then
                    Main.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()
                .ServiceLineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed while caches and grid data are cleared, so handlers do not
            ' react to the screen emptying itself.
            WFSV.IsSuppressEvents = True

            ' set the filter caches to nothing
            FILTER_PANEL_DATA.ServiceLineID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.TeamRoleID_CACHEITEM = Nothing

            ' Ensure all datasources are nothing
            Grid_DATA.CacheItem = Nothing

            ' Ensure any datasources are cleared
            Fields.Grid.Clear()

            ' Restored before Refresh so that events raised while refreshing are handled normally.
            WFSV.IsSuppressEvents = False

            ' Calls Refresh which will cause the forms visibility to be set to false
            Refresh()

            ' Set only after Refresh, so that Refresh still saw IsInitialised as False.
            Me.IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Dim tabName As String

            Try
                Fields.Tabs.SuspendDrawing()

                ' When called from an Edit button, this achieves the following:
                '  - no need to refresh the Main Filter if the data has not changed (pre-selected)
                ' It achieves the following:
                '  - ensure the Main Filters are populated before the screen is displayed
                '  - re-populate the Main Filters if the data has changed

                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    ' For example, on first show IsInitialised is False, so the filters are
                    ' reloaded even when nothing is dirty and the cached filter data is valid.
                    _dataBinder.RefreshMainFilters()
                End If

                If Not _dataBinder.Filters_IsValid Then

                    ' With invalid filters the content is hidden whatever IsFilterButtonClicked
                    ' holds.
                    Me.IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)

                Else

                    If Not Me.IsInitialised Then
                        ' The spawn parameters are consulted only on the first refresh after
                        ' Initialise.
                        If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                            ' make the screen visible immediately
                            IsFilterButtonClicked = True
                        End If
                    End If

                    ' For example, with valid filters and IsFilterButtonClicked True,
                    ' IsContentShowing becomes True and the grid is loaded below.
                    Me.IsContentShowing = IsFilterButtonClicked

                End If

                ' Set the Content Panel visible/not visible
                SetContentPanelVisibility(Me.IsContentShowing)

                tabName = Fields.Tabs.SelectedTab
                ' Only the "Grid" tab is handled; any other selected tab skips both the grid
                ' reload and the permission refresh.
                Select Case tabName
                    Case "Grid"
                        If Me.IsContentShowing Then
                            ' The grid is reloaded only while content is visible, but its control
                            ' permissions are refreshed in either case.
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        ' Prevent any issues if the call to the database fails - rare situation, but must be addressed
                        If Me.IsAbortAndClose Then
                            ' Leaving here skips focus, menu and filter panel updates; the Finally
                            ' block still reports the failure.
                            Exit Sub
                        End If

                        ' Update the Control permission states based on current information
                        _businessLogic.Grid_RefreshControlPermissions()

                End Select



                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' Select the Initial Control
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    Main.MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and auto-collapse is on;
                ' otherwise it is expanded, and the showing flag is passed either way.
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally

                ' On an abort outside validation, the dirty flag is cleared and the grid
                ' permissions are refreshed before the critical error is raised, so the screen is
                ' not left marked dirty.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    Me.DataBinder.IsDirty = False
                    Me.BusinessLogic.Grid_RefreshControlPermissions()
                    Main.MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' _view is set in Initialise, so this must not be called before Initialise succeeds.
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()

            ' Ensure any trailing References will not error.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If

        End Sub

        Public Overrides Sub SelectPrevious()

            ' Ensure any trailing References will not error.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If

        End Sub

        Public Overrides Sub SelectInitialControl()

            ' Falls back to the first filter control when no initial control is set.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If

        End Sub

        ''' <summary>
        ''' Walks the tab order recursively, skipping controls whose TabStop is False; currentIndex
        ''' counts the steps taken. With the default limit of 50, a call started at 0 returns
        ''' Nothing once a 51st step would be needed. It also returns Nothing when the screen
        ''' reports no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, _
           Optional ByVal currentIndex As Integer = 0, _
           Optional ByVal limit As Integer = 50 _
           ) As Control

            currentIndex += 1

            ' this code is just a safety precaution to ensure we don't get caught in an infinite loop
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return nextControl
            End If

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Unlike GetNextControl, this lets the framework wrap around and descend into nested
            ' containers, stopping only on tab stops.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Moves forward from the collapse button inside the expanded filter panel, with
            ' wrapping, so the first tab-stop control after it receives focus.
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(CType(Fields.FilterPanelCollapseButton, Control), True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                ' If the content panel is not found, neither its visibility nor the collapse
                ' button permission is changed.
                If contentPanel IsNot Nothing Then
                    contentPanel.Visible = isVisible
                    If isVisible Then
                        ' The collapse button gets FullAccess only while the content is visible,
                        ' and AccessDenied while it is hidden.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

    End Class


End Namespace
