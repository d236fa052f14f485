' Drives the project-type list screen's lifecycle. Initialise stores the spawn parameters and
' checks the user's Project Data Admin permission. It then creates Fields, DataBinder,
' BusinessLogic, Controller and View once each; Controller must come after Fields and
' BusinessLogic because its constructor attaches their handlers. ShowScreen clears the cached
' filter and grid data with events suppressed and calls Refresh. Refresh reloads filters when
' needed, decides whether the content panel shows, fills the grid for the Grid tab, then sets
' focus and collapses or expands the filter panel. Failures are routed through SetAbortAndClose
' and reported by MainForm.ScreenCriticalError.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.ProjectType
Imports TELRAREL.Main.Screens.ProjectType.List
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base.ScreenAccess
Imports RalnoRo.WinForms.Interfaces


Namespace ProjectType.List

Public Class Configuration
Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields:"

    Private _view As View

    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region " Configured Properties:"

    ''' <summary>
    ''' Returns the MAIN content panel of this screen. For general use.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            ' Typed Object, so members used on it elsewhere in this class, such as ActiveControl,
            ' GetNextControl and SelectNextControl, are resolved at run time against whatever
            ' panel the lookup returns.
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property

#End Region

#Region " Core Properties:"

    ''' <summary>
    ''' Gets the Business Logic class.
    ''' </summary>
    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    ''' <summary>
    ''' Gets the Data Binder class.
    ''' </summary>
    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    ''' <summary>
    ''' Shorthand property to access all the Screen's control fields.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
        Get
            ' _fields comes from the base class; the cast expects the Fields instance that
            ' Initialise creates, and yields Nothing before then.
            Return CType(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the Cancel button is selected by tab key
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares by control name only, so any active control named CancelButton counts.
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

#End Region

#Region " Public Methods:"

    ''' <summary>
    ''' Starts True, so once filters are valid Refresh shows content even before the Filter button
    ''' is pressed.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True
    Public Property IsFilterButtonClicked As Boolean
        Get
            Return _IsFilterButtonClicked
        End Get
        Set(value As Boolean)
            _IsFilterButtonClicked = value
        End Set
    End Property

    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: the permission check runs before any component is created, so a denied user
    ''' returns with no Fields, binder, logic, controller or view built.
    ''' </summary>
    Public Overrides Sub Initialise(parameters As ISpawnParameters)
        ' Assigned through the concrete SpawnParameters property, so the ISpawnParameters passed
        ' in must be a SpawnParameters at run time or the conversion fails.
        Me.SpawnParameters = parameters

        ' IsInitialised goes False here and only becomes True at the end of ShowScreen, so the
        ' first Refresh resets filters to defaults and applies spawn values.
        IsInitialised = False
        ClearAbortAndClose()

        ScreenName = "ProjectType.List"
        ScreenTitle = "Project Types"

        If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Project Data Admin", False) = RalnoRo.WinForms.Security.PermissionType.Denied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Project Data Admin"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try

            ' Each component is created only while still Nothing, so calling Initialise again
            ' reuses them and the Controller's AddHandler calls are not repeated.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            ' Must follow Fields and BusinessLogic, because the Controller constructor reads both
            ' to wire control events.
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Runs on success too; the critical-error report is raised only when the abort flag is
            ' set.
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies each control's configured permission to the action buttons, the grid tab and the
    ''' three filter controls.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .AddProjectTypeButton.ControlPermissions.ApplyPermissionType()
            .ExportReportButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            .TaxAuthorityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FilterExtensionTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' Drawing stays suspended until Refresh resumes it near its end.
        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed only while the cached lists and grid are cleared, and are
        ' re-enabled before Refresh runs.
        Settings.WFSV.IsSuppressEvents = True

        ' Dropping the cached filter and grid results means nothing from an earlier showing is
        ' reused; Refresh loads fresh data.
        FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterExtensionTypeID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing

        Fields.Grid.Clear()

        Settings.WFSV.IsSuppressEvents = False

        Refresh()

        ' Set only after the first Refresh, so that pass sees the screen as uninitialised.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            Fields.Tabs.SuspendDrawing()

            ' Do this at all times unless otherwise required (i.e. when the user clicks the 'Filter' button):
            If IsInitialised = False OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then   ' May be called multiple times
                ' Filters are reloaded on the first pass, when the binder is marked dirty, or when
                ' FILTER_PANEL_DATA reports the selections invalid; otherwise the existing lists
                ' and choices are kept.
                _dataBinder.RefreshMainFilters()
            End If

            ' Filters_IsValid returns True unconditionally, so the else branch is the path taken
            ' and content visibility follows IsFilterButtonClicked.
            If Not _dataBinder.Filters_IsValid() Then
                ' NOTE: default settings on Filter panel set as required, then tests if content can be populated:
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                If Not IsInitialised Then
                    ' Only on the first pass: a spawn call carrying a visible filter value forces
                    ' the content to show.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If
                End If

                ' Show content if Filter button has been clicked even if it has no filters:
                IsContentShowing = IsFilterButtonClicked
            End If

            ' Also enables the filter collapse button only while content is visible.
            SetContentPanelVisibility(IsContentShowing)

            ' Populate/refresh controls based on selected Tab:
            Select Case Fields.Tabs.SelectedTab
                ' Grid is the only tab handled; any other selected tab gets no content refresh
                ' here.
                Case "Grid"

                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If

                    ' A failed grid load sets the abort flag and has already reported itself, so
                    ' the rest of the refresh is skipped; the Finally below still runs.
                    If IsAbortAndClose Then
                        Exit Sub
                    End If

                    ' -----------------------------------------------------------------------------------------------------------
                    ' Selection of Tabs need to be handled by BusinessLogic class if they cascade or trigger data updates etc.
                    ' Any data processing should be handled by the DataBinder class
                    ' -----------------------------------------------------------------------------------------------------------

            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            _businessLogic.RefreshState()

            ' Focus goes to the spawn-chosen control when there is one, otherwise to the first
            ' filter.
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

            ' The filter panel is collapsed only when content is showing and the auto-collapse
            ' setting is on; in every other case it is expanded.
            If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Unlike Initialise, the report here also requires IsNotValidation from the base
            ' class.
            If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        ' Relies on Initialise having created _view.
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' These guards make tab navigation do nothing before Initialise has built Fields.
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
        ' First, attempt to select the InitialControl as controlled by spawn parameters:
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

#End Region

#Region " Internal Methods:"

    ''' <summary>
    ''' Walks from currentControl to the next control in tab order, recursing past controls whose
    ''' TabStop is False. currentIndex counts calls and limit caps them: with the defaults the first
    ''' call makes currentIndex 1, each skipped control adds one, and the 51st call returns Nothing.
    ''' Nothing is also returned when the panel has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
            Return GetNextControl(ctl, isForward, currentIndex, limit)
        Else
            Return ctl
        End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, Optional isForward As Boolean = True)
        ' tabStopOnly, nested and wrap are all True, so selection skips non-tab-stops, enters
        ' child containers and wraps from the last control back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starts from the collapse button and moves forward, so the chosen control is the first tab
    ''' stop after that button in the expanded filter panel, wrapping if needed.
    ''' </summary>
    Friend Sub SelectFirstFilter()
        ' Select the first filter whose RuntimePermissionType is not set to "Hidden":
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(
            Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields
            ' The panel is looked up on the main form's dock rather than through ScreenWindow;
            ' when it is not found, neither the panel nor the collapse button changes.
            Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If contentPanel IsNot Nothing Then
                contentPanel.Visible = isVisible
                ' The collapse button is enabled only while content shows, so the filter panel can
                ' be collapsed only when there is visible content.
                If isVisible Then   ' Is the inverse of the PREVIOUS value
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
                End If
            End If
        End With
    End Sub

#End Region

End Class

End Namespace
