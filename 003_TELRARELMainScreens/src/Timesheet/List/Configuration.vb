Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace Timesheet.List

	''' <summary>
	''' Screen configuration for the timesheet list. Initialise creates its parts only once, so they
	''' are reused when the screen is initialised again.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		''' <summary>
		''' Once the filters are valid, this flag alone decides whether the content panel shows.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = False
		Public Property SpawnParameters As SpawnParameters
#End Region

#Region "Properties"

		''' <summary>
		''' Declared without a type, so this returns Object. Calls made through Screen, such as
		''' GetNextControl and ActiveControl, are late-bound.
		''' </summary>
		Friend ReadOnly Property Screen()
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
				Return DirectCast(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' Only valid while a control inside Screen has focus, because ActiveControl is read
		''' without a check.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

#End Region

#Region "Initialisation"

		Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			' Assigned before the permission check, because Refresh reads SpawnParameters without
			' a null check. DirectCast throws if the parameters are of another type.
			Me.SpawnParameters = DirectCast(parameters, SpawnParameters)
			'---------------------------------------------------------------------------
			'	Ensure that IsInitialised is set at the beginning of this method.  This
			'	is because it is referenced when TABSUIDs are being assigned to controls.
			'---------------------------------------------------------------------------
			IsInitialised = False
			ClearAbortAndClose()

			ScreenName = "Timesheet.List"
			ScreenTitle = "Timesheets"

			'---------------------------------------------------------------------------
			' Check permissions
			'---------------------------------------------------------------------------
			If (WFSV.CurrentUser.SecurityContext.GetPermissionType("Timesheets") = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then
				AccessDenied($"User has Access Denied permission for Timesheets Security Group", "You do not have permission to access to this screen")
				' On access denied the Try block is skipped. No fields, binder, logic, controller
				' or view are created, and IsInitialised stays False.
				Exit Sub
			End If

			Try

				'---------------------------------------------------------------------------
				'	Create Variables - only create these variables if they haven't been created.
				'	If the screen is flagged as a hidden template (to be reused without closing),
				'	then variables may have already been created on an earlier initialisation.
				'---------------------------------------------------------------------------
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
					' Create the controller after Fields and BusinessLogic. Its constructor wires
					' handlers from .Fields controls to .BusinessLogic methods, and neither may be
					' Nothing at that point.
					_controller = New Controller(Me)
				End If
				If _view Is Nothing Then
					_view = New View(Me)
				End If

				Fields.Tabs.SelectDefaultTab()

				'---------------------------------------------------------------------------
				'	Screen Setup
				'---------------------------------------------------------------------------
				_view.Initialise()

			Catch ex As Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Both catch paths set the abort flag, so the critical error is reported once,
				' whichever exception occurred.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			'---------------------------------------------------------------------------
			'	Apply the initial permissions here for all controls.
			'---------------------------------------------------------------------------
			With Fields
				.AddTimesheetButton.ControlPermissions.ApplyPermissionType()
				.ExportReportButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()

				.TimesheetYearFilterComboBox.ControlPermissions.ApplyPermissionType()
				.TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.TimesheetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
				.ProjectIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.TimesheetSubTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.CostCentreIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
			End With

		End Sub

		Public Overrides Sub ShowScreen()
			'---------------------------------------------------------------------------
			'	Suspend drawing during the first load to minimise repaints
			'	associated with screen rendering.
			'---------------------------------------------------------------------------
			Me.Fields.Tabs.SuspendDrawing()

			' Events stay suppressed only while the filter cache items and grid are cleared. They
			' are turned back on before Refresh runs.
			WFSV.IsSuppressEvents = True

			'---------------------------------------------------------------------------
			' Initialise FILTER_PANEL_DATA
			'---------------------------------------------------------------------------
			FILTER_PANEL_DATA.TimesheetYear_CACHEITEM = Nothing
			FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.TimesheetTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ProjectID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.CostCentreID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing


			'---------------------------------------------------------------------------
			' Initialise Grids
			'---------------------------------------------------------------------------
			Grid_DATA.CacheItem = Nothing

			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False

			' IsInitialised is still False during this first Refresh. That forces
			' RefreshMainFilters and, without a spawn call value, keeps the content panel hidden.
			Refresh()

			' Set only after the first Refresh. Later refreshes then reload filters only when the
			' binder is dirty or the cached filter data is invalid.
			IsInitialised = True

		End Sub

#End Region

		Sub New()

		End Sub

#Region "Refresh"

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()

				' Filters are reloaded on first load, when the binder is dirty, or when the cached
				' filter panel data no longer matches Fields.
				If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
					DataBinder.RefreshMainFilters()
				End If

				' Content stays hidden when the filters are invalid, or on first load with no
				' spawn call value. In that case the user must press Filter before any grid data
				' loads.
				If (Not DataBinder.Filters_IsValid()) OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else
					' A visible-filter spawn value counts as a Filter click, so the grid shows
					' without user action. Nothing here resets IsFilterButtonClicked to False
					' afterwards.
					If SpawnParameters.HasVisibleFilterSpawnCallValue Then
						IsFilterButtonClicked = True
					End If
					IsContentShowing = IsFilterButtonClicked
				End If

				SetContentPanelVisibility(IsContentShowing)

				' Only the Grid tab loads data, and only while content is showing.
				Select Case Fields.Tabs.SelectedTab

					Case "Grid"
						If IsContentShowing Then
							BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						End If

						' Leave as soon as the grid refresh flags an abort. The Finally block
						' still reports the critical error.
						If IsAbortAndClose Then
							Exit Sub
						End If
				End Select

				'---------------------------------------------------------------------------
				' reset the scrollbar once the refresh is complete
				' this acts to bring the view back to the top after updating the grid
				'---------------------------------------------------------------------------
				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

				BusinessLogic.RefreshState()

				'---------------------------------------------------------------------------
				' Refresh Menu Items (mainly for Admin Screen)
				'---------------------------------------------------------------------------

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

				' Auto-collapse applies only while content is showing. Otherwise the filter panel
				' is expanded so the user can set filters.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					'---------------------------------------------------------------------------
					' Ensure state is correct
					'---------------------------------------------------------------------------
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If

				Fields.Tabs.ResumeDrawing()

			Catch ex As Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Unlike Initialise, the critical error is raised here only when IsNotValidation
				' is also true.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

#End Region

#Region "Layout"

		'---------------------------------------------------------------------------
		'	Screen layout is created here.  Most of the time you will not need to
		'	change anything, however view the Layout documentation file for more
		'	information on how to modify the Layout to better suit your screen.
		'---------------------------------------------------------------------------
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

#End Region

#Region "Input Methods"

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

#End Region

#Region "Select Next / Previous"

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

#End Region

#Region "Select Initial Control"

		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.[Select]()
			Else
				'---------------------------------------------------------------------------
				' Set the focus to the filter panel to allow the user
				' to change filters or collapse / expand the filters
				'---------------------------------------------------------------------------
				SelectFirstFilter()
			End If
		End Sub

		''' <summary>
		''' Returns the next tab-stop control and skips controls that are not tab stops. It returns
		''' Nothing when no next control exists. With the default limit of 50, the 51st nested call
		''' returns Nothing, so a loop of non-tab-stop controls cannot recurse forever.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			'---------------------------------------------------------------------------
			'	Detect infinite loop scenario and terminate this function
			'---------------------------------------------------------------------------
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			End If

			'---------------------------------------------------------------------------
			' Get the next control
			'---------------------------------------------------------------------------
			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			'---------------------------------------------------------------------------
			' If the next control is not tab stop, GetNextControl will try again recursively
			'---------------------------------------------------------------------------
			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
			End If

			'---------------------------------------------------------------------------
			' Else return the next control
			'---------------------------------------------------------------------------
			Return nextControl

		End Function

		''' <summary>
		''' wrap:=True cycles back to the first tab stop inside Screen instead of moving focus out
		''' of the screen.
		''' </summary>
		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			'---------------------------------------------------------------------------
			' Select next TAB STOP only within the screen
			'---------------------------------------------------------------------------
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		''' <summary>
		''' Start from FilterPanelCollapseButton, so focus lands on the first tab stop after it in
		''' the expanded filter panel. If none follows, selection wraps around.
		''' </summary>
		Friend Sub SelectFirstFilter()
			'---------------------------------------------------------------------------
			' Select the filter panel - when the grid tab is selected, if we have filters
			' display on screen, we place the control focus on the filter panel button
			' this will facilitate document navigation to vie wthe filters direcrly and 
			' speed up data entry
			'
			' we want to select the first control on the filter panel
			' get the first control on the filter panel and set Control.Select to true
			'---------------------------------------------------------------------------
			DirectCast(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		''' <summary>
		''' The collapse button is FullUser only while the content panel is visible, and
		''' AccessDenied while it is hidden. If no content panel is found, neither the panel nor the
		''' button permission changes.
		''' </summary>
		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				'---------------------------------------------------------------------------
				' set the visibility of the content panel
				'---------------------------------------------------------------------------
				Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

				If contentPanel IsNot Nothing Then
					contentPanel.Visible = isVisible

					If isVisible Then
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullUser
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
					End If

				End If
			End With
		End Sub

#End Region
	End Class

End Namespace
