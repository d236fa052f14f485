' Runs the client team member details screen. Initialise checks the user's permission and then
' creates the fields, data binder, business logic, controller and view, each only if it does not
' exist yet. ShowScreen clears the cached filter values and the grid, calls Refresh, and only then
' marks the screen initialised. Refresh reloads the filters when needed, decides whether the
' content panel shows, refreshes the grid tab and sets the filter panel state. Errors on either
' path put the screen into an abort-and-close state, which is reported to the main form; the
' remaining helpers move focus among the screen's controls.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base

Namespace Client_TeamMember.Details

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Declarations "

    ''' <summary>
    ''' Initialise creates these only when they are Nothing, so repeated Initialise calls keep the
    ''' same instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ''' <summary>
    ''' Defaults to False, so the content panel stays hidden on the first Refresh with valid filters
    ''' until the Filter button is clicked or spawn filter values set this.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = False
    ''' <summary>
    ''' Refresh reads this only on the first pass, before IsInitialised is set, to decide whether
    ''' spawn filter values should open the content panel.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters

#End Region

#Region " Properties "

    ''' <summary>
    ''' Determines whether the Filter Button is clicked. If this value is set then show the grid. Otherwise hide the grid.
    ''' </summary>
    Public Property IsFilterButtonClicked() As Boolean
        Get
            Return (_IsFilterButtonClicked)
        End Get
        Set (value As Boolean)
            _IsFilterButtonClicked = value
        End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
        Get
            Return (_SpawnParameters)
        End Get
        Set (value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Looks up the content panel by id on every access; IsCancelButtonActive and GetNextControl
    ''' both work against it.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return (_businessLogic)
        End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return (_dataBinder)
        End Get
    End Property

    Friend ReadOnly Property Fields As Fields
        Get
            ' Casts the base class's field store, which Initialise fills, so this is Nothing until
            ' Initialise has run past its permission check.
            Return DirectCast(Me._fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Returns TRUE if the CancelButton is active. 
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Gives False when nothing in the content panel has focus.
            Return (Screen.ActiveControl IsNot Nothing AndAlso Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

#End Region

#Region " IConfiguration Implementation "

    ''' <summary>
    ''' Initialise has two main jobs: 1. Ensure that the fields are created in memory so that the view can display them. 2. Ensure that the fields are populated with cached and/or default values.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' Cleared so that the next Refresh treats the screen as new: it reloads the filters and
        ' may apply spawn filter values.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "Client_TeamMember.Details"
        Me.ScreenTitle = "Client Team Members"

        ' With access denied, the method returns before any component is created.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Team Members") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", ("Client Team Members")), ("You do not have permission to access to this screen"))
            Exit Sub
        End If

        Try
            ' Order matters: Fields must exist before the others, and Controller's constructor
            ' attaches Fields events to BusinessLogic handlers, so BusinessLogic must come first.
            If (Me._fields Is Nothing) Then Me._fields = New Fields(Me)
            If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
            If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
            If (_controller Is Nothing) Then _controller = New Controller(Me)
            If (_view Is Nothing) Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab()

            _view.Initialise()

        Catch e As TELRAREL.Common.Structures.ScreenDataException
            ' This exception carries parameter text and a user message; any other exception passes
            ' only itself.
            Me.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ex)
        Finally
            ' Runs after either catch, so an abort is reported to the main form only once.
            If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .Grid_DeselectAllButton.ControlPermissions.ApplyPermissionType()
            .Grid_SelectAllButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
            .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .NewTaxContactUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .NewAdminUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .NewSalesPersonUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    ''' <summary>
    ''' Show Screen should clear all the filters and the grid, then refresh the screen.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while the caches and grid are cleared, so change handlers do not
        ' react to the clearing.
        WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.NewTaxContactUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.NewAdminUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.NewSalesPersonUID_CACHEITEM = Nothing
        GRID_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised may still be False, so it reloads the filters first;
        ' the flag is set only afterwards.
        Refresh()

        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Me.Fields.Tabs.SuspendDrawing()
            'If the screen has not been initialised or if the data has been changed then you will need to repopulate the filters
            If (Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse FILTER_PANEL_DATA.IsValid(Me.Fields) = False) Then
                _dataBinder.RefreshMainFilters()
            End If

            'If the screen is in an NULL state as a result of corrupted or null filter values then hide the content screen
            If (_dataBinder.Filters_IsValid() = False) Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                ' Example: on the first refresh, spawn parameters carry a visible filter value, so
                ' the flag becomes True and the grid shows without a click. Later refreshes leave
                ' the flag as it is.
                If (Me.IsInitialised = False AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue) Then
                    Me.IsFilterButtonClicked = True
                End If
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            'Show or hide the ContentPanel. The content panel (whether it is empty or filled with the grid) is only visible if the user has clicked the FilterButton
            Me.SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the "Grid" tab is handled; any other selected tab skips the grid refresh and
            ' permission update.
            Select Case (Me.Fields.Tabs.SelectedTab)
                Case ("Grid")
                    If (Me.IsContentShowing) Then _businessLogic.RefreshGrids_GridTab()
                    ' Stops if the grid refresh aborted; the Finally block then reports it.
                    If (Me.IsAbortAndClose) Then Exit Sub
                    _businessLogic.Grid_RefreshControlPermissions()
            End Select

            'Reset the scroll position of the expanded filter panel
            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            Me.SelectInitialControl()

            If (Common.Helpers.RENNONOR.IsRefreshMenuCount) Then Main.MainForm.RefreshMenuItems()

            ' The filter panel is collapsed only when content shows and auto-collapse is on;
            ' otherwise it is expanded.
            If (Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel) Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch s As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(ex)
        Finally
            ' An abort is reported only when IsNotValidation holds. The dirty flag is cleared, so
            ' dirtiness alone will not make the next Refresh reload the filters.
            If (Me.IsAbortAndClose AndAlso Me.IsNotValidation) Then
                _dataBinder.IsDirty = False
                _businessLogic.Grid_RefreshControlPermissions()
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return (_view.CreateScreen())
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If (Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If (Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        If (Me.InitialControl Is Nothing) Then
            SelectFirstFilter()
        Else
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If
    End Sub

#End Region

#Region " Other Methods "

    ''' <summary>
    ''' Walks the content panel's tab order and recurses past controls with TabStop False. Example:
    ''' a first call with index 0 checks 1 against the limit of 50, so after 50 lookups it gives
    ''' Nothing. A Nothing from the panel is returned as is.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control
        currentIndex += 1
        If (currentIndex > limit) Then Return (Nothing)

        Dim nextControl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Windows.Forms.Control)
        If (nextControl IsNot Nothing AndAlso nextControl.TabStop = False) Then
            Return (Me.GetNextControl(nextControl, isForward, currentIndex, limit))
        Else
            Return (nextControl)
        End If

    End Function

    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
        ' Moves only among tab stops, includes nested children, and wraps from the last control
        ' back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button in the expanded filter panel and moves forward, so focus
        ' goes to the next tab stop after it, wrapping if needed.
        DirectCast(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Windows.Forms.Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Me.Fields
            Dim pnl = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            ' When the content panel is not docked, neither its visibility nor the collapse
            ' button's permission changes.
            If (pnl IsNot Nothing) Then
                pnl.Visible = isVisible
                If (isVisible) Then 
                    ' The collapse button can be used only while content is visible; otherwise
                    ' access is denied, so the filter panel cannot be collapsed over an empty
                    ' screen.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If
        End With
    End Sub

#End Region

End Class

End Namespace
