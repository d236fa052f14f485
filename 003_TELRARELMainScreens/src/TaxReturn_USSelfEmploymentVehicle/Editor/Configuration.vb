' Configures the vehicle list dialog. Initialise checks group permission and builds the screen's
' Fields, DataBinder, BusinessLogic, Controller and View once. ShowScreen clears cached data and
' filters before the first Refresh, and Refresh reloads controls, tab filters, grid and button
' state in that order. IsScreenTabFilterRefreshInProgress is set around the filter reload so that
' BusinessLogic's grid and state refreshes skip their work until Refresh calls them itself.
' IsInitialised and MainTab_IsInitialised stay False until a full pass completes, which forces the
' first Refresh to reload everything.
Namespace TaxReturn_USSelfEmploymentVehicle.Editor
    
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
	
	Public Sub New()
	End Sub

    ''' <summary>
    ''' Read by BusinessLogic.RefreshGrids_MainTab and RefreshState, which return at once while it
    ''' is True.
    ''' </summary>
    Private _IsScreenTabFilterRefreshInProgress As Boolean = False
    Public Property IsScreenTabFilterRefreshInProgress As Boolean
        Get
            Return _IsScreenTabFilterRefreshInProgress
        End Get
        Set(ByVal value As Boolean)
            _IsScreenTabFilterRefreshInProgress = value
        End Set
    End Property	
	
    ''' <summary>
    ''' False until a Refresh finishes without abort; while it is False, Refresh reloads the tab
    ''' filters whatever their cache holds.
    ''' </summary>
    Private _MainTab_IsInitialised As Boolean = False
    Public Property MainTab_IsInitialised As Boolean
        Get
            Return _MainTab_IsInitialised
        End Get
        Set(ByVal value As Boolean)
            _MainTab_IsInitialised = value
        End Set
    End Property


	'***************************************************************
    'Extended Property SpawnParameters
    '***************************************************************
    Private _SpawnParameters As SpawnParameters
	Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property
	
    Private _IsCloseOnSave As Boolean = False
    Friend Property IsCloseOnSave As Boolean
        Get
            Return _IsCloseOnSave
        End Get
        Set(ByVal value As Boolean)
            _IsCloseOnSave = value
        End Set
    End Property

    Private _IsResetOnSave As Boolean = False
    Friend Property IsResetOnSave As Boolean
        Get
            Return _IsResetOnSave
        End Get
        Set(ByVal value As Boolean)
            _IsResetOnSave = value
        End Set
    End Property
	

    Friend ReadOnly Property Screen As Object
        Get
            Return Me.DialogForm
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

	
    ''' <summary>
    ''' Compares the name of the active control on the dialog form; Screen is typed Object, so the
    ''' lookup is late bound.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        Me.IsInitialised = False
        Me.MainTab_IsInitialised = False
        Me.ClearAbortAndClose()
        Me.DialogWidth = 620
        Me.DialogHeight = 540
        Me.ScreenName = "TaxReturn_USSelfEmploymentVehicle.Editor"
        Me.ScreenTitle = "US Self-Employment Vehicles"

        ' A Hidden permission for the group denies the screen and returns before any component is
        ' built.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.Hidden Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            ' Order matters: Controller attaches handlers to Fields and BusinessLogic, so both
            ' must exist first. Each part is created only when missing, so a repeated Initialise
            ' keeps the existing ones.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .Main_AddTaxSelfEmploymentVehicle_USButton.ControlPermissions.ApplyPermissionType()
			.Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the caches, the filter selection and the grid are cleared,
        ' then turned back on before Refresh.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM = Nothing
        Me.Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue = Nothing

		Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()
        
		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        Me.Refresh()
		
        Me.DataBinder.SetControlInitialValues()
        Me.IsCloseOnSave = False
        ' IsInitialised is set only after Refresh, so this first Refresh always reloads the
        ' controls and RefreshGrids_MainTab always reloads the grid data.
        Me.IsInitialised = True
    End Sub

   Public Overrides Sub Refresh() 
        Try
            ' Controls reload on the first showing, when the binder is dirty, or when the cached
            ' screen data is invalid.
            If (Not Me.IsInitialised) OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()

            Me.IsContentShowing = True
	
			' While the flag is True, filter changes made by the reload do not refresh the grid or
			' state; the single grid refresh below follows.
			Me.IsScreenTabFilterRefreshInProgress = True
			If (Not Me.MainTab_IsInitialised) OrElse (Not TAB_MAIN_FILTER_DATA.IsValid(Me.Fields)) Then _dataBinder.RefreshTabFilters_MainTab()
            Me.IsScreenTabFilterRefreshInProgress = False

            If Me.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

            ' After an abort the tab stays uninitialised and the state refresh is skipped.
            If Me.IsAbortAndClose Then Exit Sub
            Me.MainTab_IsInitialised = True
            _businessLogic.RefreshState()
            Me.SelectInitialControl()
            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' The critical error is raised only when IsNotValidation also holds.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If
    End Sub

    ''' <summary>
    ''' Walks the tab order from currentControl and skips controls with TabStop False by recursion.
    ''' Each step raises currentIndex, and once it passes limit (50 by default) the search returns
    ''' Nothing, so a 51st step ends it. Steps after the first always move forward.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then Return GetNextControl(nextControl, True, currentIndex, limit) Else Return nextControl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Lets the form pick the next tab-stop control, nested ones included, wrapping past the
        ' last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class

End Namespace
