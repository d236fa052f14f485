' Runs the "All Projects" list screen: it builds the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View collaborators, passes itself to each one, and exposes them so
' they can reach one another. The expected call order is Initialise, then ShowScreen, which clears
' the filter caches and the grid and then calls Refresh; Refresh can run again later. Refresh
' decides whether the content panel is shown. It then reloads the grid on the Grid tab, recomputes
' state, sets focus and collapses or expands the filter panel. Failures in Initialise and Refresh
' go through SetAbortAndClose, and a Finally block reports them to MainForm.ScreenCriticalError.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Activity
Imports RalnoRo.WinForms.Content
Imports TELRAREL.Common.Structures.Logging

Namespace Project.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each collaborator is created once in Initialise and reused on later calls. Each one receives
    ''' this object, which is how they reach one another.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Once the filters are valid, Refresh copies this value into IsContentShowing, so the grid
    ''' stays hidden until it is True. Refresh also sets it itself when the spawn parameters carry a
    ''' visible filter value.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' The panel is typed as Object, so the ActiveControl, GetNextControl and SelectNextControl
    ''' calls made on it are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property [Screen] As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        End Get
    End Property

#Region "Properties - FRIEND ReadONLY"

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
    ''' Hides the base member of the same name so it can return the screen-specific Fields type
    ''' filled in by Initialise.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control inside the content panel is named exactly CancelButton.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Resets IsInitialised and the abort state first, so a repeated call starts from a clean flag
    ''' state while keeping any collaborators that already exist.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "Project.List"
        Me.ScreenTitle = "All Projects"

        'Security Check
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("All Projects") = PermissionType.AccessDenied Then
            ' An AccessDenied result stops the method before the Try block, so no collaborator is
            ' built and no critical-error report is made. Any other permission type continues.
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "All Projects"), _
                            "You do not have permission to access to this screen", _
                            "Initialise")
            Exit Sub
        End If

        Try
            ' Fields must exist before the others, because their constructors and the Controller
            ' read config.Fields.
            If Me._fields Is Nothing Then
                Me._fields = New Fields(Me)
            End If


            If Me._customMethods Is Nothing Then
                Me._customMethods = New CustomMethods(Me)
            End If


            If Me._dataBinder Is Nothing Then
                Me._dataBinder = New DataBinder(Me)
            End If

            If Me._businessLogic Is Nothing Then
                Me._businessLogic = New BusinessLogic(Me)
            End If

            ' The Controller must come after Fields and BusinessLogic, because its constructor
            ' wires the Fields controls to BusinessLogic handlers. The Nothing check stops those
            ' handlers being attached twice on a repeated Initialise.
            If Me._controller Is Nothing Then
                Me._controller = New Controller(Me)
            End If

            If Me._view Is Nothing Then
                Me._view = New View(Me)
            End If

            'Custom Methods must be initialised FIRST
            Me._customMethods.Initialise()

            'Controller - no need for initialise method - one-time only
            'Logic - no need for initialise method - All Through Process

            'Default to first tab
            Me.Fields.Tabs.SelectDefaultTab()

            ' The View is initialised last, after the default tab has been chosen.
            Me._view.Initialise()

        Catch se As ScreenDataException
            ' A ScreenDataException passes its parameter text and user-facing message separately;
            ' any other exception is passed whole.
            Me.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Exit Sub
        Catch ex As Exception
            Me.SetAbortAndClose(ex)
            Exit Sub
        Finally
            ' Runs after either catch, or after success; it reports only when the abort flag has
            ' been set.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Applies stored permissions to the action buttons, the grid tab and each filter input. A
    ''' control that is not listed here gets no permission applied.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .AddProjectButton.ControlPermissions.ApplyPermissionType()
            .AddProject_CopyButton.ControlPermissions.ApplyPermissionType()
            .ExportReportButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .TaxContactUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AdminUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .FilterWorkflowStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FilterTaxYearFilterComboBox.ControlPermissions.ApplyPermissionType()
            .TaxAuthorityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProjectTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .HasNoParentProjectFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProjectComplexityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .AssignedToUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ProjectStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .CompletedDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .CompletedDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Drawing is resumed only at the end of a successful Refresh.
        Me.Fields.Tabs.SuspendDrawing()

        'PERFORMANCE - Toggle is Suppress Events to speed up screen loading on initialise
        '       Set it to true here, and turn it back to false in refresh
        '       If you forget - things in the panels refresh will not raise events.
        WFSV.IsSuppressEvents = True

        'Clear any cache that was used to show the screen - 
        FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AdminUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM = Nothing
        FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.AssignedToUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        ' The grid is cleared while events are still suppressed, so no change handlers fire.
        ' Suppression is lifted just after, before Refresh runs.
        Me.Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False


        Me.Refresh()

        ' This is set only after the first Refresh, so that call sees Not IsInitialised: it always
        ' reloads the main filters and keeps content hidden unless a spawn call value is present.
        Me.IsInitialised = True

    End Sub

    ''' <summary>
    ''' Rebuilds the visible state from the current filters: it chooses whether content shows,
    ''' reloads the grid when needed, then updates state, focus, the menu and the filter panel
    ''' layout.
    ''' </summary>
    Public Overrides Sub Refresh()

        Try
            Me.Fields.Tabs.SuspendDrawing()

            'Refresh Isolated Data
            '   1. Always when not initialised - first run
            '   2. Always when dirty
            '   3. When filters are not valid
            If Not Me.IsInitialised _
                OrElse _dataBinder.IsDirty _
                OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then

                ' Reloads the filter panel data. It skips this only when already initialised, the
                ' binder is not dirty and FILTER_PANEL_DATA reports the current filters as valid.
                Me._dataBinder.RefreshMainFilters()

            End If

            ' Example: on the first Refresh with no spawn call value, IsInitialised is False and
            ' HasSpawnCallValue is False, so content is hidden and the default tab is selected. On
            ' a later Refresh with valid filters, content shows only if IsFilterButtonClicked is
            ' True.
            If Not Me._dataBinder.Filters_IsValid() _
                OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then

                Me.IsContentShowing = False

                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    Me.IsFilterButtonClicked = True
                End If
                Me.IsContentShowing = Me.IsFilterButtonClicked

            End If

            'Apply Content Panel Visibility
            Me.SetContentPanelVisibility(Me.IsContentShowing)



            '***************************************
            'NOW we show or hide the content panel
            '***************************************
            'CURRENTLY DOING NOTHING IF Screen is in DataEntry or DataEdit Mode
            Select Case Me.Fields.Tabs.SelectedTab
                ' Only the Grid tab is handled. It is reloaded only while content is showing, by
                ' calling the handler directly with no sender or event arguments.
                Case "Grid"
                    If Me.IsContentShowing Then
                        Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If

                    ' The grid reload can set the abort flag without throwing. Leaving here skips
                    ' focus, the layout changes and ResumeDrawing, and the Finally block still
                    ' reports the error.
                    If Me.IsAbortAndClose Then
                        Exit Sub
                    End If
            End Select


            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            Me._businessLogic.RefreshState()

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            ' The filter panel collapses only when content is showing and auto-collapse is
            ' switched on; otherwise it is expanded.
            If Me.IsContentShowing _
                AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If


            Me.Fields.Tabs.ResumeDrawing()

        Catch se As ScreenDataException
            Me.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Exit Sub
        Catch ex As Exception
            Me.SetAbortAndClose(ex)
            Exit Sub
        Finally
            If Me.IsAbortAndClose Then
                ' Unlike in Initialise, an abort is reported here only when IsNotValidation also
                ' holds.
                If Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Depends on Initialise having created _view.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        'MUST RETURN 

        Return Me._view.CreateScreen()
    End Function

    ''' <summary>
    ''' Key handling is passed straight to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        Me._businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Does nothing if Fields or its Tabs have not been built yet.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing Then
            If Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End If

    End Sub


    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing Then
            If Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Focus followed by Select moves input to the stored control. With no stored control, the
    ''' first filter is selected instead.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If

    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order and skips controls whose TabStop is False, recursing
    ''' once per skipped control. currentIndex counts the lookups: the call that raises it past
    ''' limit returns Nothing, so with the default of 50, at most 50 lookups happen. It also returns
    ''' Nothing when the panel has no further control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex += 1


        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        'Use recursive sub if next control is not tabstop
        '   Pass current Index and limit
        '   Only do this is limit is NOT HIT
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else

            Return nextControl
        End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves to the next tab-stop control, including nested children, and wraps around at the
        ' end of the order.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstFilter()
        ' Selects the control that follows the collapse button in the expanded filter panel's tab
        ' order, searching nested children and wrapping.
        With CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control)
            .SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
        End With
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Me.Fields
            ' Looks the panel up through the main form's ScreenDock rather than ScreenWindow. If
            ' no panel is found, neither the visibility nor the collapse button permission
            ' changes.
            Dim contentLayoutpanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If contentLayoutpanel IsNot Nothing Then
                contentLayoutpanel.Visible = isVisible

                If isVisible Then
                    ' The collapse button gets Edit permission only while content is visible, and
                    ' AccessDenied while content is hidden.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If

            End If
        End With

    End Sub

End Class
End Namespace
