' Sets up and drives the Non-US employment income dialog. Initialise checks the user's security
' group, sets the dialog's size and names, then creates the fields, data binder, business logic,
' controller and view. ShowScreen clears cached data and the employer filter, then calls Refresh.
' Refresh reloads controls and tab filters when needed, refreshes the grid, and then applies state
' permissions and focus. Failures in Initialise and Refresh set the abort flag and can raise a
' critical error.
Imports RalnoRo.WinForms
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSEmploymentIncome.Editor
Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	''' <summary>
	''' While True, RefreshGrids_MainTab and RefreshState exit at once; Refresh sets it only around
	''' the tab filter reload.
	''' </summary>
	Property IsScreenTabFilterRefreshInProgress As Boolean = False

#Region "  Constructors, properties and initialisation "
	Property MainTab_IsInitialised As Boolean = False
	Property SpawnParameters As SpawnParameters
	Friend Property IsCloseOnSave As Boolean = False
	Friend Property IsResetOnSave As Boolean = False

	Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
		'Set Constructors
		Me.SpawnParameters = spawnParameters

		'Instantiation
		IsInitialised = False
		MainTab_IsInitialised = False
		ClearAbortAndClose()

		'Set Screen Properties
		DialogWidth = 920
		DialogHeight = 496
		ScreenName = "TaxReturn_NonUSEmploymentIncome.Editor"
		ScreenTitle = "Non-US Employment Income"

		'Access Denied
		If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = Security.PermissionType.AccessDenied Then
			' Returning here skips creating fields, binder, logic, controller and view in this
			' call.
			AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
			Exit Sub
		End If

		Try

			'Set Controls
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			' The controller comes after fields and business logic because its constructor binds
			' their members to events.
			If _controller Is Nothing Then _controller = New Controller(Me)

			'Set Layout
			If _view Is Nothing Then _view = New View(Me)

		Catch ex As Structures.ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			If IsAbortAndClose = True Then Main.MainForm.ScreenCriticalError(Me)
		End Try
	End Sub

	Public Overrides Sub ApplyInitialPermissions()
		With Fields
			.Main_AddTaxEmploymentButton.ControlPermissions.ApplyPermissionType()
			.Main_TaxEmployerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

	''' <summary>
	''' The resets run with Settings.WFSV.IsSuppressEvents True; the single Refresh after it is
	''' re-enabled reloads the data.
	''' </summary>
	Public Overrides Sub ShowScreen()
		'Reset Screen Data entry Fields
		Settings.WFSV.IsSuppressEvents = True

		'Reset Screen Data
		SCREENDATA.CacheItem = Nothing
		TAB_MAIN_FILTER_DATA.TaxEmployerID_CACHEITEM = Nothing
		Fields.Main_TaxEmployerIDFilterComboBox.SelectedValue = Nothing
		Grid_DATA.CacheItem = Nothing
		Fields.Grid.Clear()

		Settings.WFSV.IsSuppressEvents = False

		'Load grid
		Refresh()

		'Update small tables
		DataBinder.SetControlInitialValues()

		'Set Screen Permissions
		IsCloseOnSave = False
		IsInitialised = True
	End Sub

	''' <summary>
	''' Controls reload only on first load, when the binder is dirty or screen data is invalid. Tab
	''' filters reload before the main tab's first initialisation or when their data no longer
	''' matches the fields.
	''' </summary>
	Public Overrides Sub Refresh()
		'Refresh and Reload Screen Data
		Try
			'Refresh Screen
			If IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse SCREENDATA.IsValid = False Then
				_dataBinder.RefreshControls()
			End If

			IsContentShowing = True

			'Screen Tab Filters 
			IsScreenTabFilterRefreshInProgress = True

			If MainTab_IsInitialised = False OrElse TAB_MAIN_FILTER_DATA.IsValid(Fields) = False Then _dataBinder.RefreshTabFilters_MainTab()

			IsScreenTabFilterRefreshInProgress = False

			'Screen Tabs
			If IsContentShowing = True Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

			' An abort here leaves MainTab_IsInitialised False, so the next Refresh rebuilds the
			' tab filters.
			If IsAbortAndClose = True Then Exit Sub

			'Set Screen Permissions
			MainTab_IsInitialised = True
			_businessLogic.RefreshState()

			'Focus Control
			SelectInitialControl()

			'Refresh Menu Items
			If RENNONOR.IsRefreshMenuCount = True Then Main.MainForm.RefreshMenuItems()

		Catch ex As Structures.ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			'Abort
			If IsAbortAndClose = True AndAlso IsNotValidation = True Then Main.MainForm.ScreenCriticalError(Me)
		End Try

	End Sub

	Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		'Shortcut keys
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectInitialControl()
		If Not InitialControl Is Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		End If
	End Sub


#End Region

#Region " Control Properties "


	Friend ReadOnly Property Screen As Object
		Get
			Return DialogForm
		End Get
	End Property


	Friend Shadows ReadOnly Property BusinessLogic() As BusinessLogic
		Get
			Return _businessLogic
		End Get
	End Property


	Friend Shadows ReadOnly Property DataBinder() As DataBinder
		Get
			Return _dataBinder
		End Get
	End Property

	Friend Shadows ReadOnly Property Fields() As Fields
		Get
			Return DirectCast(_fields, Fields)
		End Get
	End Property

#End Region

#Region " Control States "

	''' <summary>
	''' True when the dialog's active control is named "CancelButton".
	''' </summary>
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			Return (Screen.ActiveControl.Name = "CancelButton")
		End Get
	End Property

#End Region

#Region " TabIndex Navigation "
	''' <summary>
	''' Skips controls whose TabStop is False by recursing, counting steps in currentIndex. With the
	''' default limit of 50, the 51st step returns Nothing instead of looping forever.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
		currentIndex += 1
		If currentIndex > limit Then Return Nothing
		Dim ctl As Control
		ctl = Screen.GetNextControl(currentControl, isForward)

		If Not ctl Is Nothing AndAlso ctl.TabStop = False Then
			ctl = GetNextControl(ctl, True, currentIndex, limit)
		End If

		Return ctl
	End Function

	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		Screen.SelectNextControl(currentControl, isForward, True, True, True)
	End Sub
#End Region




End Class
End Namespace
