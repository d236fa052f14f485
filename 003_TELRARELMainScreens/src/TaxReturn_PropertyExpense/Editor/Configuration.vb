' Sets up and drives the Rental Expenses dialog as a subclass of the framework's screen
' configuration. Initialise checks the user's access, then creates the Fields, DataBinder,
' BusinessLogic, Controller and View objects, each given this instance so they share its flags and
' caches. ShowScreen clears cached lists and calls Refresh. Refresh reloads controls, then tab
' filters, then grid data, and finally control state, in that order. Key presses are forwarded to
' BusinessLogic, and errors at any stage set the abort flag that leads to a critical screen error.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxPropertyExpense
Imports TELRAREL.Main.Screens.TaxReturn_PropertyExpense
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_PropertyExpense.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields "


#Region " Refresh State Flags "
    ' this flag stops control events firing when the main tab filter controls  change programmatically.
    Private _IsScreenTabFilterRefreshInProgress As Boolean = False
    Public Property IsScreenTabFilterRefreshInProgress() As Boolean
      Get
        Return _IsScreenTabFilterRefreshInProgress
      End Get
      Set(ByVal value As Boolean)
        _IsScreenTabFilterRefreshInProgress = value
      End Set
    End Property

    ''' <summary>
    ''' False until the first Refresh gets past the abort check, so that first Refresh always loads
    ''' the tab filters.
    ''' </summary>
    Private _MainTab_IsInitialised As Boolean = False
    Public Property MainTab_IsInitialised() As Boolean
      Get
        Return _MainTab_IsInitialised
      End Get
      Set(ByVal value As Boolean)
        _MainTab_IsInitialised = value
      End Set
    End Property

#End Region

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region " Properties "

    ''' <summary>
    ''' Set in Initialise with DirectCast before the Try block, so spawn parameters of another type
    ''' raise an InvalidCastException straight to the caller.
    ''' </summary>
    Public Property SpawnParameters() As SpawnParameters

    ''' <summary>
    ''' Reset to False by ShowScreen on every showing.
    ''' </summary>
    Private _IsCloseOnSave As Boolean = False
    Friend Property IsCloseOnSave() As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(ByVal value As Boolean)
        _IsCloseOnSave = value
      End Set
    End Property

    Private _IsResetOnSave As Boolean = False
    Friend Property IsResetOnSave() As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(ByVal value As Boolean)
        _IsResetOnSave = value
      End Set
    End Property

    ''' <summary>
    ''' Typed as Object, so calls such as ActiveControl and GetNextControl on it are bound at run
    ''' time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        Return DialogForm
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


    ''' <summary>
    ''' Casts the base class's field holder to this screen's Fields type; it is Nothing until
    ''' Initialise creates it.
    ''' </summary>
    Friend ReadOnly Property Fields() As Fields
      Get
        Return DirectCast(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' True when the focused control's Name is exactly CancelButton.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#Region "Tab Filters"

#End Region

#End Region


#Region " Initialise "

    ''' <summary>
    ''' The permission check runs before any helper object is built, so a denied user leaves
    ''' Initialise with no helpers. Each helper is created only when Nothing, so a repeated call
    ''' keeps the existing instances.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
      ' suppose the Initialise function is called once only during the screens lifetime,
      ' perform one-time operations here.
      Me.IsInitialised = False
      Me.MainTab_IsInitialised = False

      Me.ClearAbortAndClose()

      Me.DialogWidth = 920
      Me.DialogHeight = 496
      Me.ScreenName = "TaxReturn_PropertyExpense.Editor"
      Me.ScreenTitle = "Rental Expenses"

      ' A Hidden permission level on this security group means no access to the screen.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.Hidden Then

        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
          "You do not have permission to access to this screen",
          "Initialise")
        Return
      End If

      Try
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch ex As ScreenDataException
        Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        Me.SetAbortAndClose(ex)

      Finally
        If Me.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)

        End If
      End Try
    End Sub

#Region " SetupControls "

    ''' <summary>
    ''' Applies the initial permissions of the add button and the property filter combo.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields

#Region " Other Controls "

        ' if this is impacted in the RefreshFeature then do not set the initial value here.
        ' it will override the correct value in the state because its set afterwards.

        .Main_AddTaxPropertyExpenseButton.ControlPermissions.ApplyPermissionType()

        .Main_TaxPropertyIDFilterComboBox.ControlPermissions.ApplyPermissionType()

#End Region

      End With

    End Sub

#End Region

#End Region

#Region " Refresh "


    ''' <summary>
    ''' The cached lists, filter value and grid are reset while WFSV.IsSuppressEvents is True, and
    ''' the flag is cleared before Refresh so refresh-driven events run normally. IsInitialised is
    ''' set only after Refresh, so the first Refresh always reloads controls and
    ''' RefreshGrids_MainTab always rebinds the grid.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      WFSV.IsSuppressEvents = True
      ' clear combobox cache items to ensure lists are always starting from blank.
      SCREENDATA.CacheItem = Nothing
      TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM = Nothing
      Fields.Main_TaxPropertyIDFilterComboBox.SelectedValue = Nothing
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False
      Refresh()


      Me.DataBinder.SetControlInitialValues()
      Me.IsCloseOnSave = False ' extra failsafe, stops cancel button causing a save is something goes wrong with the DialogResults
      Me.IsInitialised = True
    End Sub

    ''' <summary>
    ''' Fires each save from a contained screen and every place an object is updated using the Update modal screen.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        ' Controls are reloaded on the first showing, when the binder is dirty, or when the cached
        ' screen data is invalid.
        If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

          _dataBinder.RefreshControls()
        End If

        Me.IsContentShowing = True

        ' While this flag is True, RefreshGrids_MainTab and RefreshState return at once if filter
        ' control events fire during the load.
        Me.IsScreenTabFilterRefreshInProgress = True
        If Not Me.MainTab_IsInitialised OrElse Not TAB_MAIN_FILTER_DATA.IsValid(Fields) Then
          _dataBinder.RefreshTabFilters_MainTab()
        End If
        Me.IsScreenTabFilterRefreshInProgress = False

        If Me.IsContentShowing = True Then
          _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)   ' must be after all controls have been set with the correct permissions
        End If

        If Me.IsAbortAndClose Then Exit Sub    ' sometimes users will cancel within a refresh.  abortandclose will be set.
        Me.MainTab_IsInitialised = True       ' declare the initialisation stage as complete.

        ' Runs after the grid refresh so the add button's state reflects the same field values.
        _businessLogic.RefreshState()

        Me.SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As ScreenDataException
        Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        Me.SetAbortAndClose(ex)

      Finally
        ' A critical screen error is raised only when the abort is not a validation case.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub


#End Region

#Region " Screen Content Views "

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen

    End Function

#End Region

#Region " Control Event Handlers "

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)

    End Sub

#End Region

#Region " Screen Control Methods "

    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      End If

    End Sub

    ''' <summary>
    ''' Stops after limit steps: with the default 50, a chain of 50 controls without tab stops
    ''' returns Nothing. For example, if the next two controls lack TabStop and the third has it,
    ''' currentIndex goes 1, 2, 3 and the third control is returned.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean,
            Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      ' cycles through all next controls until it gets to a tabstop == true one.
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If
      Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)
      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
        Return GetNextControl(ctl, isForward, currentIndex, limit)
      End If

      Return ctl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Only tab-stop controls are chosen, nested children are included, and selection wraps past
      ' the last control.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

#End Region

  End Class
End Namespace
