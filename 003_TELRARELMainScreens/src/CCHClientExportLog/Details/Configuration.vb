Imports RalnoRo
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace CCHClientExportLog.Details

	''' <summary>
	''' Screen settings object: owns the Fields, View, DataBinder, BusinessLogic, Controller and
	''' CustomMethods for one screen instance, and each of them is given this object.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

		Private _view As Details.View
		Private _dataBinder As Details.DataBinder
		Private _businessLogic As Details.BusinessLogic
		Private _controller As Details.Controller
		Private _customMethods As Details.CustomMethods

#Region "Accessible Fields"
		'Non-Public variables have a 1 to 1 correlation with a Field
		' They have the same name and can be used to set or get properties of the Field
		Public Property IsFilterButtonClicked As Boolean = True
		Public Property SpawnParameters As Details.SpawnParameters
		Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

#End Region


#End Region

#Region "Properties"

		Friend ReadOnly Property Screen As Object
			Get
				' Returned as Object, so member calls on it are late bound.
				Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
			End Get
		End Property

		Friend ReadOnly Property BusinessLogic As Details.BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

		Friend ReadOnly Property DataBinder As Details.DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

		Friend ReadOnly Property Fields As Details.Fields
			Get
				Return CType(_fields, Details.Fields)
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' Matches by control name, so renaming the cancel button makes this always False.
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As Details.CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

#Region "Initialise Screen"
		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			Me.SpawnParameters = spawnParameters 'may not be required as same info in ScreenWindow.SpawnParameters

			'This is not Settings.IsInitialised 
			' - this IsInitialised is for this instanace of this screen, 
			' - Settings.IsInitialised is for the entire Session of screens.
			IsInitialised = False

			' Clear the aborting flag if set
			ClearAbortAndClose() ' clear this flag so that the code can check to see if it has occured during this routine

			' Set the screen name and title
			' This must be called in the Initialise routine
			ScreenName = "CCHClientExportLog.Details"
			ScreenTitle = "CCH Client Export"

			' Security Permission Validation
			' NOTE: If you change the secutity group name here you must change it in Factories.CreateScreen also
			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("CCH Client Export Log", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "CCH Client Export Log"), "You do not have permission to access to this screen", "Initialise")
				' Leaves before the Try, so no collaborator is created and the Finally block below
				' does not run.
				Exit Sub
			End If

			' Screen Initialisation
			Try
				' Instantiate the classes
				' The Business logic can refer back to the Screen Configuration and vice versa
				If _fields Is Nothing Then _fields = New Details.Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New Details.CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New Details.DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New Details.BusinessLogic(Me)
				' The Controller constructor reads Fields and BusinessLogic to wire events, so
				' both must already exist. The Nothing checks mean a repeated Initialise does not
				' register handlers twice.
				If _controller Is Nothing Then _controller = New Details.Controller(Me)
				If _view Is Nothing Then _view = New Details.View(Me)

				_customMethods.Initialise()

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch ex As TELRAREL.Common.Structures.ScreenDataException
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\CCHClientExportLog\CCHClientExportLog.Details\Configuration.vb", "Initialise")
			Catch ex As Exception
				Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\CCHClientExportLog\CCHClientExportLog.Details\Configuration.vb", "Initialise")
			Finally
				' The Finally block also runs on success. ClearAbortAndClose at the start makes
				' sure the flag only reflects failures from this call.
				If Me.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

#End Region

#Region "Apply Initial Permissions"
		Public Overrides Sub ApplyInitialPermissions()

			With Fields
				' Give View Panel and Tabs initial Permission Type
				'NOTE: The controls inside them have their own PermissionTypes
				' As each Panel and Tab is selected the ApplyPermissionType() method will make all controls in it 
				' have the correct PermissionType
				'NOTE: The Form will handle the ApplyPermissionType() for the FILTER_PANEL and CONTENT_PANEL
				' This is because they are always available, no matter what Security Group the current User has
				.GridTab.ControlPermissions.ApplyPermissionType()
				.EventLog_CCHClientExportTab.ControlPermissions.ApplyPermissionType()

				' Filter controls get their permission types applied here explicitly, in addition
				' to the tabs.
				.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
				.ClientExportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
#End Region

#Region "Show Screen"
		Public Overrides Sub ShowScreen()

			Fields.Tabs.SuspendDrawing()

			' Suppresses change events while the cache items and grids are cleared, so the filter
			' and grid handlers wired by the Controller do not run on half-cleared data.
			WFSV.IsSuppressEvents = True

			' Clear Grid
			Details.FILTER_PANEL_DATA.ClientExportStatusID_CACHEITEM = Nothing
			' Clearing the cache items makes the filter and grid data bind again from scratch
			' during the Refresh below.
			Details.Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			Details.EventLog_CCHClientExportGrid_DATA.CacheItem = Nothing
			Fields.EventLog_CCHClientExportGrid.Clear()


			WFSV.IsSuppressEvents = False

			' Show Screen
			Me.Refresh()
			' Set after Refresh so that Refresh still sees the first-show state. That state forces
			' RefreshMainFilters and allows the spawn filter value to be applied.
			Me.IsInitialised = True
		End Sub

#End Region

#Region "Refresh Screen"
		Public Overrides Sub Refresh()

			Try
				Fields.Tabs.SuspendDrawing()
				' Filters are bound again on the first show, after edits, or when the stored
				' filter data no longer validates against the Fields.
				If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not Details.FILTER_PANEL_DATA.IsValid(Fields) Then
					' Refresh(bind) the Filter data and set the CacheItem for the Filter Fields on all Tabs for this screen
					' You can also just call Filters.RefreshFromScreen() if you need to refresh the filters only for the current Tab
					' These CacheItems are used in the DataBinder.RefreshFilters and DataBinder.RefreshGrids methods
					' so they can match the Field Values to the Filter string to display it to the user
					_dataBinder.RefreshMainFilters()
				End If

				' Based on the refreshed(bound) filter data, EITHER
				' a. expand the content panel for the grid 
				' b. not expand the content panel for the grid, set focus to the first filter control and optionally show a summary page for the tab
				If Not _dataBinder.Filters_IsValid() Then
					Me.IsContentShowing = False
					Me.Fields.Tabs.SelectDefaultTab(False)
				Else
					' Only on the first show can a spawn call that carries a visible filter value
					' force the content panel open. Later refreshes rely only on
					' IsFilterButtonClicked.
					If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
					' Set the IsContentShowing flag. Basically if it is True we will make the content panel visible.
					' If not we will change the Spawn command to the filter command and make the content panel hidden
					Me.IsContentShowing = IsFilterButtonClicked
				End If

				' Apply the IsContentShowing flag
				Me.SetContentPanelVisibility(Me.IsContentShowing)

				' Refresh(bind) and load the Grid Data into the Grid, Check if the Filter Panel is expanded. 
				' This will save time by not loading the entire grid, than having to change the filter in the grid itself
				Select Case Me.Fields.Tabs.SelectedTab
					' These strings must match the tab names. Any other selected tab loads no
					' grid.
					Case "Grid"
						' Grid Tab is the default Tab
						' Check if the Filter Panel is expanded. 
						' This will save time by not loading the entire grid, than having to change the filter in the grid itself
						If Me.IsContentShowing Then
							_businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						End If
						' Exit Sub still runs the Finally block, so an abort shows the critical
						' error screen unless IsNotValidation is False.
						If Me.IsAbortAndClose Then Exit Sub
					Case "EventLog_CCHClientExport"
						' Event Log CCHClientExport Tab
						' Check if the Filter Panel is expanded. 
						' This will save time by not loading the entire grid, than having to change the filter in the grid itself
						If Me.IsContentShowing Then
							_businessLogic.RefreshGrids_EventLog_CCHClientExportTab(Nothing, Nothing)
						End If
						If Me.IsAbortAndClose Then Exit Sub
				End Select

				' Reset the scroll bars for the filter panel to the top
				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

				' Refresh the State object values and Monitor any Fields if required
				_businessLogic.RefreshState()

				' Give Focus to the Initial Control
				Me.SelectInitialControl()

				' Refresh the MENU NavigatorButton counts if required
				If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

				' AutoCollapse Filter Panel
				If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					' Collapses only when content is showing and the session setting is on.
					' Otherwise the filter panel stays expanded.
					App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
				End If

				Fields.Tabs.ResumeDrawing()

			Catch ex As TELRAREL.Common.Structures.ScreenDataException
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\CCHClientExportLog\CCHClientExportLog.Details\Configuration.vb", "Refresh")
			Catch ex As Exception
				Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\CCHClientExportLog\CCHClientExportLog.Details\Configuration.vb", "Refresh")
			Finally
				' Aborts raised during validation do not show the critical error screen.
				If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
					' A non recoverable error occurred
					' Display a critical error screen and do not give the user anymore options
					My.Forms.MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

#End Region

#Region "Get Screen View"
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

			Return _view.CreateScreen()

		End Function

#End Region

#Region "Key Down Event Handler"
		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

			_businessLogic.KeyDown(key)

		End Sub
#End Region

#Region "Tab and  Control Switching"

#Region "Tab Switching"

		''' <summary>
		''' Select next Control or Tab based on the InitialControl value or the first Control of the last Filter Panel
		''' </summary>
		''' <remarks></remarks>
		Public Overrides Sub SelectNext()

			' Guards against calls made before Fields and its Tabs exist.
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
				Me.Fields.Tabs.SelectNext()
			End If

		End Sub

		''' <summary>
		''' Select Previous Control or Tab based on the InitialControl value or the first Control of the last Filter Panel
		''' </summary>
		''' <remarks></remarks>
		Public Overrides Sub SelectPrevious()

			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
				Me.Fields.Tabs.SelectPrevious()
			End If

		End Sub

#End Region

		' Start the selection process for the first Control either by focusing on the InitialControl - if it is not Nothing 
		' or just the first control that can be focussed upon 
		' You can find all the controls via the ScreenTabs
		Public Overrides Sub SelectInitialControl()

			If Me.InitialControl IsNot Nothing Then
				' InitialControl has been set
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				Me.SelectFirstFilter()
			End If

		End Sub

#End Region

#Region "Control and Panel Extensions"
		'These methods extend the SELECT functionality as you can SELECT controls 
		'depending on whether the control is a button or not and panels

		'<remarks>This does NOT Select the control but just gets the next control</remarks>
		Friend Function GetNextControl(ByVal currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex = currentIndex + 1
			' Stops the search after limit steps (50 by default), so a screen with no TabStop
			' control returns Nothing instead of recursing without end.
			If currentIndex > limit Then
				Return Nothing
			End If
			Dim ctrl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			' Skips controls with TabStop False. Nothing from Screen.GetNextControl is returned as
			' is.
			If ctrl IsNot Nothing AndAlso Not ctrl.TabStop Then
				'Keep getting the next control until a TabStop TRUE is found
				Return GetNextControl(ctrl, True, currentIndex, limit)
			End If
			Return ctrl
		End Function

		Friend Sub SelectNextControl(ByVal currentControl As Control, isForward As Boolean)

			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub

#End Region

#Region "Helper Methods"

		Friend Sub SelectFirstFilter()

			' Focus goes to the first tab stop after the collapse button, wrapping around, with
			' nested controls included.
			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

		End Sub

		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
			'Determines whether the Content Panel is Visible and whether the Menu Panel is Enabled

			Dim panel As LayoutPanel

			With Fields

				panel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				' If the content panel is not found, neither visibility nor the collapse button
				' permission changes.
				If panel IsNot Nothing Then
					panel.Visible = (isVisible)
					If isVisible Then
						' Re-enables the collapse button once content is visible.
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
					Else
						'Grid may generate rows so don't hide the Collapse button but disable it
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
					End If
				End If

			End With

			' Nav will automatically be disabled because the ContentPanel is no longer visible

		End Sub

#End Region

	End Class

#Region "State Object"
	''' <summary>
	''' Immutable snapshot: its value can only be set through the constructor.
	''' </summary>
	Public Structure State

		Public Sub New(
		 ByVal IsCCHClientExportTab As Boolean
		)
			Me.IsCCHClientExportTab = IsCCHClientExportTab
		End Sub

		Public ReadOnly Property IsCCHClientExportTab As Boolean

	End Structure

#End Region

End Namespace
