Imports System.Diagnostics.CodeAnalysis
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common.Structures

Namespace QualityDesc.List
''' <summary>
''' Configuration for the quality expectation list screen. It owns the fields, data binder, business
''' logic, controller and view, and runs the load and refresh sequence.
''' </summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

#Region "Properties"

    ''' <summary>
    ''' Refresh uses this to decide whether the content is shown when the filters are valid. Filter
    ''' changes and Clear set it to False.
    ''' </summary>
    <SuppressMessage("Microsoft.Performance", "CA1805: DoNotInitializeUnnecessarily")>
    Public Property IsFilterButtonClicked As Boolean = True

    Public Property SpawnParameters As SpawnParameters
#End Region

#Region "Friend"
    Friend ReadOnly Property Screen
        Get
            ' The content panel. IsCancelButtonActive and GetNextControl search within it.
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

    Friend Shadows ReadOnly Property Fields() As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region "Initialise"

    Public Overrides Sub Initialise(spawnParams As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParams, SpawnParameters)
        IsInitialised = False
        ClearAbortAndClose()

        ScreenName = "QualityDesc.List"        ' << Used for table lookup to the code maintained ScreenContraints table
        ScreenTitle = "QA Expectations"

        ' Access denied if current user has access denied on access group
        Dim accessGroupPermission = RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("QA Descriptions", False)
        ' An AccessDenied permission on the security group stops initialisation before any
        ' component is created.
        If accessGroupPermission = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for QA Descriptions Security Group", $"You do not have permission to access to this screen")
            Exit Sub
        End If

        Try

            ' Instantiate components just once - for performance and to generally instantiate once
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' The Controller constructor attaches handlers to Fields and BusinessLogic, so both
            ' must exist before it is created. Because components are created once, handlers are
            ' never attached twice.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

#End Region

#Region "Apply Permissions"

    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .AddQualityDescButton.ControlPermissions.ApplyPermissionType()

            'Grid Tab
            .GridTab.ControlPermissions.ApplyPermissionType()

            .TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .JobTitleGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

#End Region

#Region "SHOW"
    ''' <summary>
    ''' IsInitialised is set only after Refresh. That lets the first Refresh reload the filters and
    ''' apply spawned filter values.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        ' Stop flickering of controls when displaying content 
        Fields.Tabs.SuspendDrawing()

        ' Temporarily switch off events to avoid reload of data grids more than once
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        ' Main Filter Panel
        ' All Cache Items should be reset to null at this point
        ' Note that Main Filter Panel data items are largely initialised when RefreshMainFilters is called
        ' below, but data items are reset here first to ensure the filters are reloaded (and filters reset).
        FILTER_PANEL_DATA.TeamRoleID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM = Nothing

        ' Reset grid in data items and initial properties
        Grid_DATA.CacheItem = Nothing
        ' The filter and grid caches are cleared while events are off, so the grid is not reloaded
        ' once per reset.
        Fields.Grid.Clear()

        ' Enable events
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        Refresh()
        IsInitialised = True

    End Sub
#End Region

#Region "Refresh"
    Public Overrides Sub Refresh()
        Try
            ' Stop flickering of controls when displaying content using the Refresh method 
            Fields.Tabs.SuspendDrawing()

            ' Load filters (as required)
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse
                    Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()
            ' With invalid filters, the content is hidden and the default tab is selected.
            If Not _dataBinder.Filters_IsValid Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                ' On first load, a spawn call that carries a visible filter value shows the
                ' content without pressing Filter.
                If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If
                IsContentShowing = IsFilterButtonClicked
            End If
            SetContentPanelVisibility(IsContentShowing)

            ' Load grids on each tab (as required, logic for tab is within Tab_Enter method)
            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    ' An abort during grid loading ends the refresh before focus and panel
                    ' changes.
                    If IsAbortAndClose Then Exit Sub
            End Select

            ' Reset scrollbars set intial focus for current screen
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
            SelectInitialControl()

            ' Refresh Count
            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' Collapse the filter panel when content is initially shown
            If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If


            ' Stop flickering of controls when displaying content using the Refresh method 
            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Validation aborts do not raise the critical-error screen.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub
#End Region

#Region "GetScreenView"
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function
#End Region

#Region "KeyDown"
    Public Overrides Sub KeyDown(key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub
#End Region

#Region "Select Next and Previous and Initial"
    Public Overrides Sub SelectNext()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

        Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

        Fields.Tabs.SelectPrevious()
    End Sub


    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

#End Region

#Region "Select Next"
    ''' <summary>
    ''' Skips controls that are not tab stops by recursing, counting each step. currentIndex starts
    ''' at 0 and becomes 1 on the first call. After 50 steps past the limit it returns Nothing
    ''' instead of recursing further.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex = currentIndex + 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        'Recursion : Call the GetNextControl ( with current control as the Next Control, if the Next control is not TabStop )
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, True, currentIndex, limit)
        Else
            Return nextControl
        End If


    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        Dim expandedFilterPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)
        ' Starts after the collapse button with wrap on, so the first tab stop in the expanded
        ' filter panel is selected.
        expandedFilterPanel.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub


#End Region

#Region "UTILTIES"
#Disable Warning CA1822
    ''' <summary>
    ''' The collapse button is enabled only while the content is visible. Nothing changes if the
    ''' content panel is not found.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields

            Dim ContentPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If ContentPanel IsNot Nothing Then
                ContentPanel.Visible = isVisible
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If

        End With

    End Sub
#Enable Warning CA1822
#End Region

End Class
End Namespace
