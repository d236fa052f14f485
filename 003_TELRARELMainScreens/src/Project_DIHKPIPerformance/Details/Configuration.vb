' Runs one screen with three tabs (summary, by-complexity summary and per-project), each showing a
' grid under shared main filters plus, on the last two tabs, a status filter of its own.
' Initialise checks access and builds the helper objects once. ShowScreen empties cached filter
' items and grids, then calls Refresh, which reloads filters where needed, decides whether content
' is shown, applies spawn-time tab choices and loads only the selected tab's grids. Two per-tab
' flags make each tab reload its filters on first visit or when they are invalid. Failures in
' Initialise and Refresh go through SetAbortAndClose and, when abort is set,
' MainForm.ScreenCriticalError.
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Schema
Imports TELRAREL.Common.Enums
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.DataTypes
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants.Permissions
Imports TELRAREL.Common.Cache

Namespace Project_DIHKPIPerformance.Details
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	''' <summary>
	''' True only while Refresh is presetting a tab's status combo box from spawn parameters or
	''' reloading a tab's filters.
	''' </summary>
	Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
	''' <summary>
	''' Cleared by Initialise and set True after this tab's first full pass through Refresh; while
	''' False, Refresh reloads the tab's filters on every visit.
	''' </summary>
	Public Property Project_DIHKPIPerformanceByComplexitySummaryTab_IsInitialised As Boolean = False
	Public Property Project_DIHKPIPerformanceTab_IsInitialised As Boolean = False
	''' <summary>
	''' Starts True, so once filters are valid Refresh shows content without a further Filter press;
	''' Refresh copies it into IsContentShowing.
	''' </summary>
	Public Property IsFilterButtonClicked As Boolean = True
	''' <summary>
	''' Refresh reads the spawn-time flags only while IsInitialised is False, which covers the
	''' Refresh call made from ShowScreen.
	''' </summary>
	Public Property SpawnParameters As SpawnParameters

	Friend ReadOnly Property Screen As Object
		Get
			' Looked up on each access rather than cached, so GetNextControl, SelectNextControl
			' and IsCancelButtonActive always use the panel currently in the window.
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

    Friend Shadows ReadOnly Property Fields As Fields
		Get
			Return _fields
		End Get
    End Property

	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			' Compares by control name only, so any active control named "CancelButton" counts.
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

	''' <summary>
	''' Initialises the screen sections, fields, dataSource, controls and events
	''' </summary>
	''' <param name="spawnParameters">Check SpawnParams, passing parameters into a screen.</param>
	Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        ' Stored first because Refresh reads these parameters on its first pass.
        Me.SpawnParameters = spawnParameters

        ' Clearing these flags makes the next Refresh treat the screen and both filtered tabs as
        ' new, so it reloads the main and tab filters.
        IsInitialised = False

		Project_DIHKPIPerformanceByComplexitySummaryTab_IsInitialised = False
		Project_DIHKPIPerformanceTab_IsInitialised = False

		' Clears any earlier abort state so the Finally block below does not report a failure left
		' over from a previous run.
		ClearAbortAndClose()

		ScreenName = "Project_DIHKPIPerformance.Details"
		ScreenTitle = "DIH Performance"

		' The permission check comes before any helper is built, so on denial the screen has no
		' Fields, DataBinder, BusinessLogic, Controller or View from this call.
		If (WFSV.CurrentUser.SecurityContext.GetPermissionType("Days In House Performance", False) = PermissionType.Access_Denied) Then
			AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Days In House Performance"), "You do not have permission to access to this screen")
			Exit Sub
		End If

		Try

            ' Each helper is created only when missing, so a repeat Initialise reuses the existing
            ' objects and their wiring.
            If _fields Is Nothing Then
				_fields = New Fields(Me)
			End If

			If _dataBinder Is Nothing Then
				_dataBinder = New DataBinder(Me)
			End If

			If _businessLogic Is Nothing Then
				_businessLogic = New BusinessLogic(Me)
			End If

			' Must come after Fields and BusinessLogic, because the Controller constructor
			' attaches Fields events to BusinessLogic handlers. Because it is built only once,
			' handlers are never attached twice.
			If _controller Is Nothing Then
				_controller = New Controller(Me)
			End If
			
			If _view Is Nothing Then
				_view = New View(Me)
			End If

            ' Passes True here, while Refresh passes False when filters are invalid, which its
            ' comment describes as selecting without firing events.
            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch exDat As ScreenDataException
            ' ScreenDataException carries its own message, parameter text and user message into
            ' the abort; any other exception passes only the exception itself.
            SetAbortAndClose(exDat, exDat.Message, exDat.ParameterText, exDat.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
			' Runs after either catch, so a failure at any step reports a critical error once.
			If (IsAbortAndClose) Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
    End Sub

	''' <summary>
	''' Applies initial permissions to all screen controls that are visible when screen is spawned
	''' </summary>
	Public Overrides Sub ApplyInitialPermissions()
		' Covers the export buttons, the three tabs and every filter control; the grids and filter
		' panel buttons are not included here.
		With Fields
			.ExportProject_DIHKPIPerformanceSummaryButton.ControlPermissions.ApplyPermissionType()
			.ExportProject_DIHKPIPerformanceByComplexitySummaryButton.ControlPermissions.ApplyPermissionType()
			.ExportProject_DIHKPIPerformanceButton.ControlPermissions.ApplyPermissionType()

			.Project_DIHKPIPerformanceSummaryTab.ControlPermissions.ApplyPermissionType()
			.Project_DIHKPIPerformanceByComplexitySummaryTab.ControlPermissions.ApplyPermissionType()
			.Project_DIHKPIPerformanceTab.ControlPermissions.ApplyPermissionType()

			.DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
			.DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
			.ProjectComplexityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.OfficeID_ServiceLineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.WorkflowTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.HasNoParentProjectFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

		End With

	End Sub

	''' <summary>
	''' Clears filter and grid values, initial setup
	''' </summary>
	Public Overrides Sub ShowScreen()

        ' Drawing is suspended and IsSuppressEvents is raised while values are cleared. The flag
        ' is lowered again before Refresh, so Refresh runs with it off.
        Fields.Tabs.SuspendDrawing()
		WFSV.IsSuppressEvents = True
        
		' Dropping the cached items for the main and tab filters, together with the reset flags,
		' forces Refresh to rebuild them.
		FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = Nothing
		TAB_PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARY_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM = Nothing
		Fields.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.SelectedValue = Nothing
        TAB_PROJECT_DIHKPIPERFORMANCE_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM = Nothing
		Fields.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.SelectedValue = Nothing
        
		' Each grid loses both its cache item and its visible rows, so nothing from an earlier
		' show remains.
		Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
		Fields.Project_DIHKPIPerformanceSummaryGrid.Clear()
		                
		Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem = Nothing
		Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.Clear()
		                
		Project_DIHKPIPerformanceGrid_DATA.CacheItem = Nothing
		Fields.Project_DIHKPIPerformanceGrid.Clear()
		                
			WFSV.IsSuppressEvents = False

            Refresh()

            ' Set only after Refresh, so the spawn-parameter branches in Refresh act on this first
            ' pass and on no later one.
            IsInitialised = True

    End Sub

	''' <summary>
	''' Refreshes the screen sections, DataSources, controls and their properties
	''' </summary>
	Public Overrides Sub Refresh()

		Try
            Fields.Tabs.SuspendDrawing()

            ' Main filters reload on the first pass, when the binder reports changes, or when the
            ' stored filter data no longer fits the current Fields.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' With invalid filters, content stays hidden even when IsFilterButtonClicked is True.
            ' The default tab is selected so the code below refreshes that tab.
            If Not _dataBinder.Filters_IsValid() Then
                ' Don't show the screen
                IsContentShowing = False

                ' Select a Tab without firing events to populate the Tab's filters
                Fields.Tabs.SelectDefaultTab(False)
            Else
                ' Automatically show the screen if we have filter parameters
                If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    ' Spawning with visible filter values shows results on the first pass without
                    ' a button press.
                    IsFilterButtonClicked = True
                End If

                ' For example, valid filters with IsFilterButtonClicked True give IsContentShowing
                ' True; with False, only the filter panel shows.
                IsContentShowing = IsFilterButtonClicked
            End If
            
            ' Content visibility is set before any grid loads, so a hidden panel never shows
            ' partial data.
            SetContentPanelVisibility(IsContentShowing)
	        
            'Set Tab InHouseKPIReportStatusID
            If Not IsInitialised AndAlso SpawnParameters.IsProject_DIHKPIPerformanceByComplexitySummaryTab Then
                ' Both spawn blocks can run; when both flags are set, the second SelectTab runs
                ' last and the per-project tab ends up selected.
                Fields.Tabs.SelectTab("Project_DIHKPIPerformanceByComplexitySummary")
                IsScreenTabFilterRefreshInProgress = True

				' The status value is written only when one was passed; otherwise the combo box
				' keeps its current value.
				If SpawnParameters.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID IsNot Nothing Then
					Fields.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.SelectedValue = SpawnParameters.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID
				End If

                IsScreenTabFilterRefreshInProgress = False
            End If

			'Set Tab InHouseKPIReportStatusID
			If Not IsInitialised AndAlso SpawnParameters.IsProject_DIHKPIPerformanceTab Then
				Fields.Tabs.SelectTab("Project_DIHKPIPerformance")
				IsScreenTabFilterRefreshInProgress = True

				If SpawnParameters.Project_DIHKPIPerformance_InHouseKPIReportStatusID IsNot Nothing Then
					Fields.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.SelectedValue = SpawnParameters.Project_DIHKPIPerformance_InHouseKPIReportStatusID
				End If

				IsScreenTabFilterRefreshInProgress = False
			End If
	        
            ' Only the selected tab is refreshed; the other tabs stay untouched until TabChanged
            ' brings them forward.
            Select Case Fields.Tabs.SelectedTab

                Case "Project_DIHKPIPerformanceSummary"
                    ' The summary tab has no filters of its own, so it only loads grids and never
                    ' uses a per-tab flag.
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_Project_DIHKPIPerformanceSummaryTab(Nothing, Nothing)
                    End If

                    ' Returning inside Try skips the scroll reset, state refresh, focus, menu and
                    ' panel steps below, but the Finally block still runs.
                    If IsAbortAndClose Then
                        Return
                    End If

                Case "Project_DIHKPIPerformanceByComplexitySummary"
                    IsScreenTabFilterRefreshInProgress = True

                    ' The tab's status filter reloads on first visit or when its stored filter
                    ' data no longer fits Fields.
                    If Not Project_DIHKPIPerformanceByComplexitySummaryTab_IsInitialised OrElse Not TAB_PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARY_FILTER_DATA.IsValid(Fields) Then
                        _dataBinder.RefreshTabFilters_Project_DIHKPIPerformanceByComplexitySummaryTab()
                    End If

                    IsScreenTabFilterRefreshInProgress = False

                    ' Grids load only when content is showing; hidden content still lets the tab
                    ' be marked initialised below.
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_Project_DIHKPIPerformanceByComplexitySummaryTab(Nothing, Nothing)
                    End If

                    If IsAbortAndClose Then
                        Return
                    End If

                    ' Set only after a pass with no abort, so a failed pass reloads the tab's
                    ' filters next time.
                    Project_DIHKPIPerformanceByComplexitySummaryTab_IsInitialised = True

                Case "Project_DIHKPIPerformance"
                    IsScreenTabFilterRefreshInProgress = True

                    If Not Project_DIHKPIPerformanceTab_IsInitialised OrElse Not TAB_PROJECT_DIHKPIPERFORMANCE_FILTER_DATA.IsValid(Fields) Then
                        _dataBinder.RefreshTabFilters_Project_DIHKPIPerformanceTab()
                    End If

                    IsScreenTabFilterRefreshInProgress = False

                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_Project_DIHKPIPerformanceTab(Nothing, Nothing)
                    End If

                    If IsAbortAndClose Then
                        Return
                    End If

                    Project_DIHKPIPerformanceTab_IsInitialised = True
                
            End Select

            'Reset scrollbars back to start
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            ' RefreshState runs after the grids, so it sees the rows just loaded.
            _businessLogic.RefreshState()

			SelectInitialControl()

			If (RENNONOR.IsRefreshMenuCount) Then
				MainForm.RefreshMenuItems()
			End If

			' The filter panel collapses only when content is showing and auto-collapse is on; in
			' every other case it expands.
			If (IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel) Then
				App.MainForm.CollapseFilterPanel(IsContentShowing)
			Else
				App.MainForm.ExpandFilterPanel(IsContentShowing)
			End If

			Fields.Tabs.ResumeDrawing()

		Catch exDat As ScreenDataException
			SetAbortAndClose(exDat, exDat.Message, exDat.ParameterText, exDat.UserErrorMessage, Nothing)

		Catch ex As Exception
			SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally
			' Unlike Initialise, an abort is reported here only when IsNotValidation is also True.
			If (IsAbortAndClose AndAlso IsNotValidation) Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try

	End Sub

	''' <summary>
	''' Creates User Interface (CONTENT_PANEL)
	''' </summary>
	''' <returns>The screen's content control</returns>
	Public Overrides Function GetScreenView() As LayoutPanel
		' Depends on _view from Initialise; before that, or after denied access, it is Nothing.
		Return _view.CreateScreen()
	End Function

	''' <summary>
	''' Sets the key combination to call the button/control event upon KeyDown
	''' Key combination to expand and collapse the filter panel.
	''' </summary>
	''' <param name="key">The key/control combination</param>
	Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectNext()
		' Fields or its Tabs can be Nothing, for example when Initialise exited on denied access
		' before creating them.
		If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
			Fields.Tabs.SelectNext()
		End If
	End Sub

	Public Overrides Sub SelectPrevious()
		If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
			Fields.Tabs.SelectPrevious()
		End If
	End Sub

	''' <summary>
	''' Selects the screen's first control using the default tab order, or otherwise sets focus to the first filter control
	''' </summary>
	Public Overrides Sub SelectInitialControl()

		' Focus and Select are both called on InitialControl; without one, focus goes to the first
		' filter.
		If (InitialControl IsNot Nothing) Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			' Select the first Filter
			SelectFirstFilter()
		End If

	End Sub

	''' <summary>
	''' Find the next enabled TabStop control on the screen using the tab order
	''' </summary>
	Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

		' The counter limits how many controls without TabStop are skipped. With the default limit
		' of 50, the 51st call returns Nothing instead of recursing further.
		currentIndex += 1
		If (currentIndex > limit) Then
			Return Nothing
		End If

		Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
		If (nextControl IsNot Nothing AndAlso Not nextControl.TabStop) Then
			' Each skipped control becomes the starting point of the next search, and currentIndex
			' carries the hop count.
			Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
		Else
			Return nextControl
		End If
	End Function

	''' <summary>
	''' Sets the focus to be on the next iterated control with TabStop set to true
	''' </summary>
	Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
		' Wrap is True, so moving past the last TabStop control returns to the first one in the
		' content panel.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	''' <summary>
	''' Sends focus to the first filter in the filter panel
	''' </summary>
	Friend Sub SelectFirstFilter()
		' The search starts at the collapse button inside the expanded filter panel, so focus
		' lands on the next TabStop control after it.
		ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
	End Sub

	''' <summary>
	''' Displays or enables the screen's content control, depending on the desired operation's functionality
	''' Enables or disables the screen's data-entry controls, depending on the user's security permissions for this screen component in relation to the desired operation's functionality and if the component is locked by another user for maintenance
	''' </summary>
	''' <param name="isVisible">Tells the screen to display the content of the screen (Display search results).</param>
	Friend Sub SetContentPanelVisibility(isVisible As Boolean)

		With Fields
            
            ' When the dock has no content panel, neither the visibility nor the collapse button
            ' permission changes.
            Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If contentPanel IsNot Nothing Then
                contentPanel.Visible = isVisible

                If isVisible Then
                    ' The collapse button is allowed only while content is visible; with results
                    ' hidden it is denied, so the filter panel stays open.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Add_Update
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Access_Denied
                End If

            
            End If
		End With

    End Sub

End Class

''' <summary>
''' Set only through the constructor; a default State has HasInvalidGrid False.
''' </summary>
Public Structure State
    Public ReadOnly Property HasInvalidGrid As Boolean

    Public Sub New(ByVal HasInvalidGrid As Boolean)
        _HasInvalidGrid = HasInvalidGrid
    End Sub
End Structure

End Namespace
