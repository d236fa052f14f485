' Runs a filterable project to-do list screen. Configuration checks the "Projects" security group,
' builds the screen's collaborators once, and drives the show and refresh cycle: it validates
' filters, shows or hides the content panel, and reloads the grid. Controller subscribes
' BusinessLogic handlers to the events of the controls held by Fields, so user actions flow from
' those controls into BusinessLogic. Initialise must run before ShowScreen or Refresh, because
' both use the binder, business logic and fields that Initialise creates.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Project_Fileholder.List

	''' <summary>
	''' Owns the screen's parts and sequences their initialisation, permission application, refresh
	''' and keyboard focus handling.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Member Variables"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
		''' <summary>
		''' Starts as True, so once the filters are valid the content shows without the user
		''' pressing the filter button first; Refresh copies it into IsContentShowing.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = True
		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

#End Region

		''' <summary>
		''' Looked up again on every access. Because it is typed as Object, calls made on it such as
		''' ActiveControl and GetNextControl are resolved at run time.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
			End Get
		End Property

		Friend Shadows ReadOnly Property BusinessLogic As TELRAREL.Main.Screens.Project_Fileholder.List.BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

		Friend ReadOnly Property DataBinder As TELRAREL.Main.Screens.Project_Fileholder.List.DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

		Friend Shadows ReadOnly Property Fields As TELRAREL.Main.Screens.Project_Fileholder.List.Fields
			Get
				Return _fields
			End Get
		End Property

		''' <summary>
		''' True only when the focused control inside the content panel has the exact name
		''' "CancelButton".
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As TELRAREL.Main.Screens.Project_Fileholder.List.CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

		''' <summary>
		''' The permission check comes first, so a denied user returns with no collaborators built.
		''' The Is Nothing guards make a repeated call reuse the existing instances, and
		''' ClearAbortAndClose resets the abort flag so the Finally block does not react to an
		''' earlier failure.
		''' </summary>
		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			IsInitialised = False
			ClearAbortAndClose()
			ScreenName = "Project_Fileholder.List"
			ScreenTitle = "To Do List"
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Projects", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Projects"), "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If

			Try

				If _fields Is Nothing Then _fields = New TELRAREL.Main.Screens.Project_Fileholder.List.Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New TELRAREL.Main.Screens.Project_Fileholder.List.CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New TELRAREL.Main.Screens.Project_Fileholder.List.DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New TELRAREL.Main.Screens.Project_Fileholder.List.BusinessLogic(Me)
				' Created after Fields and BusinessLogic because its constructor subscribes
				' handlers through both of them.
				If _controller Is Nothing Then _controller = New TELRAREL.Main.Screens.Project_Fileholder.List.Controller(Me)
				If _view Is Nothing Then _view = New TELRAREL.Main.Screens.Project_Fileholder.List.View(Me)

				_customMethods.Initialise()

				Fields.Tabs.SelectDefaultTab(True)

				_view.Initialise()
			Catch e As ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Runs for either catch path and reports any abort to the main form as a critical
				' screen error.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Each of the eight filter, tab and export controls applies its own configured permission
		''' type.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields

				.ExportReportButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()
				.AssignedToUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
				.FilterWorkflowStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.TaxAuthorityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ProjectTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ProjectStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Clears the cached filter selections and the grid while events are suppressed, so the
		''' clearing does not fire the change handlers. Refresh then runs while IsInitialised is
		''' still False, which forces the filters to reload and the spawn parameters to be read.
		''' Only after that is the screen marked initialised.
		''' </summary>
		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()
			Settings.WFSV.IsSuppressEvents = True
			FILTER_PANEL_DATA.AssignedToUID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			Settings.WFSV.IsSuppressEvents = False
			Refresh()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Me.Fields.Tabs.SuspendDrawing()
				' Reloads the main filters on the first refresh, when the binder is dirty, or when
				' the cached filter data no longer matches the fields.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()
				' With invalid filters, the content stays hidden whatever the filter button state
				' is.
				If Not _dataBinder.Filters_IsValid Then
					IsContentShowing = False
					Me.Fields.Tabs.SelectDefaultTab(False)
				Else
					' For example, on the first refresh a spawn call that carries a visible filter
					' value sets the flag to True, so the content appears at once. On later
					' refreshes the flag keeps whatever value the handlers left.
					If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
					IsContentShowing = IsFilterButtonClicked
				End If

				SetContentPanelVisibility(IsContentShowing)

				' Only the "Grid" tab has content to load; other tab names skip straight to the
				' common steps below.
				Select Case Me.Fields.Tabs.SelectedTab

					Case "Grid"
						If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						' Leaves the Try at once so the later layout steps are not run on a screen
						' that is closing; the Finally block then reports the error.
						If IsAbortAndClose Then Exit Try

				End Select

				Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

				_businessLogic.RefreshState()

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The panel collapses only when content is showing and the user setting asks for
				' auto-collapse; in every other case it is expanded.
				If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If

				Me.Fields.Tabs.ResumeDrawing()

			Catch e As ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Unlike Initialise, this reports the error only when IsNotValidation also holds.
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
		End Sub

		Public Overrides Sub SelectPrevious()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
		End Sub

		''' <summary>
		''' An InitialControl set elsewhere takes priority; otherwise focus goes to the first
		''' filter.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				Me.SelectFirstFilter()
			End If
		End Sub

		''' <summary>
		''' Skips controls without a tab stop by recursing, and each step raises currentIndex by
		''' one. With the defaults, at most 50 lookups are made before Nothing is returned. The
		''' recursive steps always pass True, so the skipping continues forward even when the first
		''' step went backward.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then Return Nothing
			Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
				Return GetNextControl(ctl, True, currentIndex, limit)
			Else
				Return ctl
			End If
		End Function

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' With wrap set, moving past the last tab-stop control returns to the first one.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			' Starts the search from the collapse button, so focus lands on the first tab-stop
			' control after it in the expanded filter panel.
			CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		''' <summary>
		''' If the dock has no content panel, nothing changes, not even the collapse button's
		''' permission.
		''' </summary>
		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
			With Me.Fields
				Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				If contentPanel IsNot Nothing Then
					CType(contentPanel, Control).Visible = isVisible
					If isVisible Then
						' While the content is visible the collapse button is usable; while it is
						' hidden the button is denied, so the filter panel cannot be collapsed
						' over an empty screen.
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
					End If
				End If
			End With
		End Sub

	End Class

	#Region "State"

	''' <summary>
	''' Immutable value that tells whether the grid holds no data.
	''' </summary>
	Public Structure State

		Public ReadOnly Property HasNoGridData As Boolean

		Public Sub New(ByVal HasNoGridData As Boolean)
			' Writes the backing field of the read-only auto property, which is the only way to
			' set it.
			_HasNoGridData = HasNoGridData
		End Sub

	End Structure

	#End Region

	#Region "Controller"

	''' <summary>
	''' Has no state of its own; its job is done once its constructor has subscribed the handlers.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Pressing Enter in any filter control routes to FilterButton_Click, the same as the
		''' filter button. The client selector reacts to TextChanged, while the combo boxes react to
		''' SelectedValueChanged.
		''' </summary>
		Public Sub New(ByVal config As TELRAREL.Main.Screens.Project_Fileholder.List.Configuration)
			With config
				AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
				AddHandler .Fields.AssignedToUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssignedToUIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssignedToUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
				AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
				AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterWorkflowStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterWorkflowStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.FilterWorkflowStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.TaxAuthorityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxAuthorityIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.TaxAuthorityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ProjectTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ProjectTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ProjectStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ProjectStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub

	End Class

	#End Region

End Namespace
