' Runs the DIR Performance screen. Initialise checks the user's permission for the "Days In Role
' Performance" group, creates the Fields, DataBinder, BusinessLogic, Controller and View helpers
' (each given this object), and selects the default tab. ShowScreen clears the cached filter items
' and both grids while events are suppressed, then calls Refresh. Refresh reloads filters when
' needed, decides whether the content panel shows, and refreshes the grids of the selected tab.
' Initialise must run before the other members because they use the helpers it creates, and any
' exception ends in SetAbortAndClose.
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Screens

Namespace Project_DIRKPIPerformance.Details

#Region " State "
	''' <summary>
	''' Immutable flag holder: HasInvalidGrid can only be set through the constructor.
	''' </summary>
	Public Structure State
#Region " Properties "
		Public ReadOnly Property HasInvalidGrid As Boolean
#End Region
#Region " Constructors "
		Public Sub New(ByVal HasInvalidGrid As Boolean)
			_HasInvalidGrid = HasInvalidGrid
		End Sub
#End Region
	End Structure
#End Region

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Instance Variables "
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		''' <summary>
		''' True only while Refresh sets or reloads the Project_DIRKPIPerformance tab filter.
		''' </summary>
		Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
		''' <summary>
		''' Goes back to False in Initialise and becomes True only after that tab's grids have
		''' refreshed without abort, so the tab's filters reload on the first visit after each
		''' Initialise.
		''' </summary>
		Public Property Project_DIRKPIPerformanceTab_IsInitialised As Boolean = False
		''' <summary>
		''' Starts True, so once the filters are valid Refresh shows the content without the Filter
		''' button being pressed.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = True
		Public Property SpawnParameters As SpawnParameters
#End Region

#Region " Properties "

		''' <summary>
		''' Declared without a type, so it returns Object, and IsCancelButtonActive and
		''' GetNextControl reach its members by late binding.
		''' </summary>
		Friend ReadOnly Property Screen
			Get
				Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
				Return _fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control of the content panel is named exactly
				' "CancelButton".
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

#End Region

#Region " Initialise "
		Public Overrides Sub Initialise(ByVal spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			Me.SpawnParameters = spawnParams


			' Flags are reset before the permission check, so a denied user leaves the screen
			' marked uninitialised.
			IsInitialised = False
			Project_DIRKPIPerformanceTab_IsInitialised = False
			ClearAbortAndClose()
			ScreenName = "Project_DIRKPIPerformance.Details"

			ScreenTitle = "DIR Performance"

			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Days In Role Performance") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Days In Role Performance"), "You do not have permission to access to this screen")
				' Returning here skips creating the helpers, so no helper exists for a denied
				' user.
				Return
			End If

			Try
				' Each helper is created only when missing, so a repeated Initialise reuses the
				' existing objects instead of wiring events again.
				If _fields Is Nothing Then _fields = New Fields(Me)

				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				' Controller must come after BusinessLogic and Fields because its constructor
				' attaches handlers from both.
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()
			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Runs on every path, so any abort recorded above is reported to the main form.
				If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try
		End Sub
#End Region

#Region " Permissions "
		''' <summary>
		''' Applies the configured permission type to both export buttons, both tabs and all seven
		''' filter controls.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.ExportProject_DIRKPIPerformanceSummaryButton.ControlPermissions.ApplyPermissionType()
				.ExportProject_DIRKPIPerformanceButton.ControlPermissions.ApplyPermissionType()

				.Project_DIRKPIPerformanceSummaryTab.ControlPermissions.ApplyPermissionType()
				.Project_DIRKPIPerformanceTab.ControlPermissions.ApplyPermissionType()

				.DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.TeamRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.WorkflowTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.HasNoParentProjectFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
#End Region

#Region " ShowScreen "
		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()

			' Events are suppressed so that clearing the combo box value and the grids does not
			' fire the handlers that Controller attached.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
			FILTER_PANEL_DATA.TeamRoleID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = Nothing

			TAB_PROJECT_DIRKPIPERFORMANCE_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM = Nothing
			' An empty Nullable(Of Integer) leaves the status filter with no selection.
			Fields.Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.SelectedValue = New System.Nullable(Of Integer)

			Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = Nothing
			Fields.Project_DIRKPIPerformanceSummaryGrid.Clear()

			Project_DIRKPIPerformanceGrid_DATA.CacheItem = Nothing
			Fields.Project_DIRKPIPerformanceGrid.Clear()

			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' Refresh runs while IsInitialised is still False, so this first pass reloads the main
			' filters and applies any spawn parameters.
			Refresh()
			IsInitialised = True
		End Sub
#End Region

#Region " Refresh "
		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()

				' Main filters reload on the first pass, when the binder is dirty, or when the
				' cached filter data no longer matches Fields.
				If Not IsInitialised _
				 OrElse _dataBinder.IsDirty _
				 OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

				' Invalid filters hide the content and return to the default tab, so no grid is
				' refreshed.
				If _dataBinder.Filters_IsValid() = False Then
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab()
				Else
					' On the first pass, a spawn call with a visible filter value forces the
					' content to show.
					If IsInitialised = False AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
					IsContentShowing = IsFilterButtonClicked
				End If
				SetContentPanelVisibility(IsContentShowing)

				' A spawn aimed at the detail tab selects it and, when a status ID is given,
				' applies it inside the in-progress flag.
				If IsInitialised = False AndAlso SpawnParameters.IsProject_DIRKPIPerformanceTab Then
					Fields.Tabs.SelectTab("Project_DIRKPIPerformance")
					IsScreenTabFilterRefreshInProgress = True
					If SpawnParameters.Project_DIRKPIPerformance_RoleKPIReportStatusID.HasValue Then Fields.Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.SelectedValue = SpawnParameters.Project_DIRKPIPerformance_RoleKPIReportStatusID
					IsScreenTabFilterRefreshInProgress = False
				End If

				Select Case Fields.Tabs.SelectedTab
					Case "Project_DIRKPIPerformanceSummary"
						If IsContentShowing Then _businessLogic.RefreshGrids_Project_DIRKPIPerformanceSummaryTab()
						' Exit Sub skips the remaining steps, including ResumeDrawing, while the
						' Finally block still reports the error.
						If IsAbortAndClose Then Exit Sub

					Case "Project_DIRKPIPerformance"
						IsScreenTabFilterRefreshInProgress = True

						' Tab filters reload on the tab's first visit or when its cached filter
						' data no longer matches Fields.
						If Project_DIRKPIPerformanceTab_IsInitialised = False OrElse Not TAB_PROJECT_DIRKPIPERFORMANCE_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_Project_DIRKPIPerformanceTab()

						IsScreenTabFilterRefreshInProgress = False

						If IsContentShowing Then _businessLogic.RefreshGrids_Project_DIRKPIPerformanceTab()
						If IsAbortAndClose Then Exit Sub

						Project_DIRKPIPerformanceTab_IsInitialised = True

				End Select

				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
				_businessLogic.RefreshState()
				SelectInitialControl()

				If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

				' The filter panel collapses only when content shows and auto-collapse is on, and
				' expands in every other case.
				If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
					RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If

				Fields.Tabs.ResumeDrawing()
			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' A critical error is reported only when the abort flag is set and IsNotValidation
				' also holds.
				If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try
		End Sub
#End Region

#Region " GetScreenView "
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function
#End Region

#Region " KeyDown "
		Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub
#End Region

#Region " SelectNext "
		Public Overrides Sub SelectNext()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
		End Sub
#End Region

#Region " SelectPrevious "
		Public Overrides Sub SelectPrevious()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
		End Sub

#End Region

#Region " SelectInitialControl "
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

#End Region

#Region " GetNextControl "
		''' <summary>
		''' Recursively skips controls whose TabStop is False and counts each step in currentIndex.
		''' For example, if the next three controls are not tab stops, the fourth is returned with
		''' currentIndex at 4. A call whose incremented index exceeds limit returns Nothing, which
		''' stops the recursion. Recursive steps always pass True, so skipping moves forward even
		''' when the first step went backward.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Int32 = 0, Optional ByVal limit As Int32 = 50) As Control
			currentIndex += 1

			If currentIndex > limit Then Return Nothing

			Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)

			If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
				Return GetNextControl(ctl, True, currentIndex, limit)
			Else
				Return ctl
			End If
		End Function
#End Region

#Region " SelectNextControl "
		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' Arguments: direction, tab stops only, nested controls included, wrap at the end.
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub
#End Region

#Region " SelectFirstFilter "
		Friend Sub SelectFirstFilter()
			' Starting from the collapse button focuses the first tab stop after it in the
			' expanded filter panel.
			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub
#End Region

#Region " SetContentPanelVisibility "
		''' <summary>
		''' When the content panel hides, the collapse button is also denied. If no content panel is
		''' found, nothing changes.
		''' </summary>
		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
			With Fields
				Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

				If contentPanel IsNot Nothing Then
					contentPanel.Visible = isVisible

					If isVisible Then
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
					End If
				End If
			End With
		End Sub
#End Region

	End Class

End Namespace
