' Sets up and drives the job title peer group list screen. Initialise stores the spawn parameters,
' resets the abort flags and checks the User Data Admin permission. It then builds Fields,
' DataBinder, BusinessLogic, Controller and View in that order, because the Controller reads
' Fields and BusinessLogic from this object when it wires events. ShowScreen clears the cached
' grid data and calls Refresh, which reloads the selected tab through BusinessLogic. A caught
' exception sets the abort-and-close state, and the Finally block then reports a critical error to
' MainForm.
Imports TELRAREL.Common.Helpers

Namespace JobTitleGroup.List
Public Class Configuration

  Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private Properties"

  ''' <summary>
  ''' Each collaborator is created only when its field is still Nothing, so a second Initialise
  ''' reuses the existing instances and the Controller does not attach its handlers twice.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

#End Region

#Region "Public Properties"

  Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Constructor"

  Public Sub New()

  End Sub

#End Region

#Region "Internal Properties"

  Friend ReadOnly Property Screen As Object
    Get
      ' The content panel is typed Object, so members used on it later, such as ActiveControl,
      ' GetNextControl and SelectNextControl, are bound late at run time.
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
  Friend ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control inside the content panel is named exactly
      ' "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

#Region "Public Functions - Inherited"

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

#Region "Cache SpawnParameters"

    Me.SpawnParameters = spawnParameters

#End Region

#Region "Initialise - flags"

    IsInitialised = False

    ' Clearing the abort state here stops a failure from an earlier run from ending this one.
    ClearAbortAndClose()

#End Region

#Region "Initialise - Screen Unique Identifiers"

    ScreenName = "JobTitleGroup.List"
    ScreenTitle = "Job Title Peer Groups"

#End Region

#Region "Permissions"

    ' Admin Access
    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("User Data Admin", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied($"User has Access Denied permission for User Data Admin Security Group", "You do not have permission to access to this screen")
      ' Leaves before the Try block, so no collaborators are built and the Finally block below
      ' does not call ScreenCriticalError.
      Exit Sub
    End If

#End Region

    Try

      ' Fields
      If _fields Is Nothing Then _fields = New Fields(Me)

      ' Data Binder
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

      ' Business Logic
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

      ' Controller
      If _controller Is Nothing Then _controller = New Controller(Me)

      ' View
      If _view Is Nothing Then _view = New View(Me)

      ' Refresh chooses its work from Fields.Tabs.SelectedTab, so a default tab must be selected
      ' before the first refresh.
      Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()

    Catch exDataException As Common.Structures.ScreenDataException

      SetAbortAndClose(exDataException, exDataException.Message, exDataException.ParameterText, exDataException.UserErrorMessage, Nothing)

    Catch ex As Exception

      SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally

      ' Runs after either Catch branch and also after a successful run, so a critical error is
      ' reported only when an abort was recorded.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

    End Try

  End Sub
  Public Overrides Sub ApplyInitialPermissions()

    With Fields

      ' Apply screen permissions that are known at initialisation (db roundtrips)
      .GridTab.ControlPermissions.ApplyPermissionType()
      .GridSaveButton.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

  Public Overrides Sub ShowScreen()

    Fields.Tabs.SuspendDrawing()

    ' Clear grid
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
    ' Grid_DATA.CacheItem is shared with DataBinder.Refresh_Grid, which fills it again from the
    ' data layer.
    Grid_DATA.CacheItem = Nothing

    Fields.Grid.Clear()
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

    Refresh()

    ' Set only after the first Refresh has returned.
    IsInitialised = True

  End Sub
  Public Overrides Sub Refresh()

    Try

      Fields.Tabs.SuspendDrawing()

      IsContentShowing = True

      ' Only the "Grid" tab has work here. For any other value the grid refresh is skipped, but
      ' the initial control is still selected.
      Select Case Fields.Tabs.SelectedTab

        Case "Grid"

          If IsContentShowing Then
            ' Refresh the grids
            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          End If

          ' Stops the refresh after a failed grid load. The Finally block still runs and reports
          ' the error.
          If IsAbortAndClose Then Exit Sub

          ' Grid Control Permissions
          _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.BeforeRefresh, Nothing)

      End Select

      ' SCREEN INITIAL CONTROL
      SelectInitialControl()

      ' If the menu screen has not yet been initialised, or the menu count on menu items needs to be refreshed, then update menu badges
      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Fields.Tabs.ResumeDrawing()

    Catch exDataException As Common.Structures.ScreenDataException

      SetAbortAndClose(exDataException, exDataException.Message, exDataException.ParameterText, exDataException.UserErrorMessage, Nothing)

    Catch ex As Exception

      SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally

      ' Only an abort that is not a validation failure clears the DataBinder dirty flag,
      ' re-applies grid permissions and reports a critical error.
      If IsAbortAndClose AndAlso IsNotValidation Then
        _dataBinder.IsDirty = False
        _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.BeforeRefresh, Nothing)
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub
  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

    Return _view.CreateScreen()

  End Function
  Public Overrides Sub KeyDown(key As KeyEventArgs)

    _businessLogic.KeyDown(key)

  End Sub

#End Region

#Region "Public Control Navigation"

  ''' <summary>
  ''' Fields can still be Nothing here if Initialise has not run or stopped early on access denied.
  ''' </summary>
  Public Overrides Sub SelectNext()

    ' Check if Tabs have been initialised
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectNext()
    End If

  End Sub
  Public Overrides Sub SelectPrevious()

    ' Check if Tabs have been initialised
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectPrevious()
    End If

  End Sub

  Public Overrides Sub SelectInitialControl()

    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    End If

  End Sub

#End Region

#Region "Internal Control Navigation"

  ''' <summary>
  ''' currentIndex counts lookups. With the default limit of 50, the call that raises it to 51
  ''' returns Nothing, so at most 50 controls are checked before giving up.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    End If

    Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    ' Check the nextControl
    If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
      ' A control found without TabStop is skipped by searching again from that control.
      Return GetNextControl(nextControl, True, currentIndex, limit)
    End If

    Return nextControl

  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

    ' tabStopOnly = true because there are actual screen controls with tabstop = false
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

  End Sub

#End Region

End Class
End Namespace
