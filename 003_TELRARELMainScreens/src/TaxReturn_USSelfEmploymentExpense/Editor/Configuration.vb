' Sets up and drives the US self-employment expense editor screen. Initialise checks the "TDO
' Submissions" permission, then builds the Fields, DataBinder, BusinessLogic, Controller and View
' helpers, each given this object so they share its state. ShowScreen clears cached data with
' events suppressed and then calls Refresh, which rebinds controls and tab filters only when
' needed, reloads the grid and updates state. Any exception in Initialise or Refresh goes to
' SetAbortAndClose and can end in MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USSelfEmploymentExpense.Editor
Public Class Configuration
  Inherits Base.Configuration

#Region " Initial Code "

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

#End Region

#Region " Properties "

  ''' <summary>
  ''' Is True only while Refresh is rebuilding the main tab filters, so other code can tell a filter
  ''' refresh from a user change.
  ''' </summary>
  Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
  Public Property MainTab_IsInitialised As Boolean = False
  Public Property SpawnParameters As SpawnParameters
  Friend Property IsCloseOnSave As Boolean = False
  Friend Property IsResetOnSave As Boolean = False

  Friend ReadOnly Property Screen As Object
    Get
      Return DialogForm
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
      Return CType(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

#Region " Overridden Methods "

  Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    ' The cast sits outside the Try block, so a parameter object of another type throws here
    ' instead of going through SetAbortAndClose.
    Me.SpawnParameters = CType(spawnParams, SpawnParameters)
    Me.IsInitialised = False
    MainTab_IsInitialised = False
    ClearAbortAndClose()

    DialogWidth = 820
    DialogHeight = 511
    ScreenName = "TaxReturn_USSelfEmploymentExpense.Editor"
    ScreenTitle = "US Self-Employment Expenses"

    ' On denial the method returns before any helper is created, so Fields, DataBinder and the
    ' others stay Nothing.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
      Return
    End If

    Try
      ' Fields and BusinessLogic must exist before the Controller, because its constructor reads
      ' both to attach handlers. The Nothing checks mean a repeated Initialise reuses the same
      ' objects and does not attach handlers twice.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

    Catch e As Common.Structures.ScreenDataException
      SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .Main_AddTaxSelfEmploymentExpense_USButton.ControlPermissions.ApplyPermissionType()
      .Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  ''' <summary>
  ''' Events stay suppressed while the cache and combo box are cleared, so setting SelectedValue to
  ''' Nothing does not run the SelectedValueChanged handler that the Controller wired up.
  ''' </summary>
  Public Overrides Sub ShowScreen()
    '++ do this first
    WFSV.IsSuppressEvents = True

    '++ new load
    SCREENDATA.CacheItem = Nothing
    TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM = Nothing
    Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue = Nothing
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()

    WFSV.IsSuppressEvents = False

    '++ Call Refresh
    Refresh()
    DataBinder.SetControlInitialValues()
    IsCloseOnSave = False
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' Controls are rebound only on first load, when there are unsaved edits, or when the cached
      ' screen data is no longer valid.
      If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If
      Me.IsContentShowing = True

      IsScreenTabFilterRefreshInProgress = True
      If Not MainTab_IsInitialised OrElse Not TAB_MAIN_FILTER_DATA.IsValid(Me.Fields) Then
        _dataBinder.RefreshTabFilters_MainTab()
      End If
      IsScreenTabFilterRefreshInProgress = False

      If Me.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

      ' If the grid refresh aborted, MainTab_IsInitialised stays False, so the next Refresh
      ' rebuilds the tab filters.
      If IsAbortAndClose Then Return

      MainTab_IsInitialised = True

      _businessLogic.RefreshState()

      SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch e As Common.Structures.ScreenDataException
      SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' The critical-error screen is shown only when the screen is aborting and IsNotValidation is
      ' also set.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    End If
  End Sub

#End Region

#Region " Public Methods "
  ''' <summary>
  ''' Walks the tab order from currentControl and skips controls whose TabStop is False. Each call
  ''' adds one to currentIndex, so with the defaults the 51st nested call returns Nothing. It also
  ''' returns Nothing when no next control exists.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    '++ protection against possible infinite loop
    If currentIndex > limit Then Return Nothing
    Dim toControl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
    If toControl IsNot Nothing AndAlso toControl.TabStop = False Then
      ' Recursion
      Return GetNextControl(currentControl:=toControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
    Else
      Return toControl
    End If
  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Unlike GetNextControl, this lets the form move the focus itself, counting only tab stops,
    ' entering child containers and wrapping from the last control to the first.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

#End Region

End Class
End Namespace
