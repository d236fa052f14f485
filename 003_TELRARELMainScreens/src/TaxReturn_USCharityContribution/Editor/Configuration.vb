' Sets up and drives the editor screen titled "US Non-Cash Charitable Contributions". Initialise
' checks the TDO Submissions permission, then creates the Fields, DataBinder, BusinessLogic,
' Controller and View components, each given this configuration. Controller is built after Fields
' and BusinessLogic because its constructor wires their events. ShowScreen drops cached screen and
' grid data, then Refresh reloads the controls, the grids, the state and the focus before the
' screen is marked initialised. Failures in Initialise and Refresh go to SetAbortAndClose, and the
' main form's ScreenCriticalError is called once the abort flag is set.
Option Infer Off
Option Explicit On

Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures


Namespace TaxReturn_USCharityContribution.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _SpawnParameters As SpawnParameters
  Public Property SpawnParameters As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(value As SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property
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

  ''' <summary>
  ''' Screen is typed Object and this file does not turn Option Strict on, so ActiveControl.Name is
  ''' resolved late-bound at run time against the dialog form.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
    ' Clearing IsInitialised makes the next Refresh call DataBinder.RefreshControls, which then
    ' resets the fields and takes TaxReturnID from the spawn parameters.
    IsInitialised = False
    ClearAbortAndClose()
    DialogWidth = 820
    DialogHeight = 476

    ScreenName = "TaxReturn_USCharityContribution.Editor"
    ScreenTitle = "US Non-Cash Charitable Contributions"
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
    Else
      Try
        ' Components are created only when missing, so a repeated Initialise reuses them and the
        ' Controller does not wire its event handlers a second time.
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
          _controller = New Controller(Me)
        End If
        If _view Is Nothing Then
          _view = New View(Me)
        End If
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End If
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .Main_AddTaxCharityContributionButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    ' The cached screen and grid data are dropped and the grid emptied while WFSV.IsSuppressEvents
    ' is True; it is set back before Refresh runs.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False
    Refresh()
    DataBinder.SetControlInitialValues()
    IsCloseOnSave = False
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' Controls are reloaded on a first show, when DataBinder.IsDirty is set, or when SCREENDATA
      ' is not valid; otherwise the values already loaded stay.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
      IsContentShowing = True
      If (IsContentShowing) Then
        _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
      End If
      If IsAbortAndClose Then Exit Sub
      _businessLogic.RefreshState()
      SelectInitialControl()
      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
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

  ''' <summary>
  ''' Repeats the search from each non-tab-stop result; currentIndex counts calls, so with the
  ''' default limit of 50 the 51st call returns Nothing instead of recursing further.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then Return Nothing
    Dim result As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If result IsNot Nothing AndAlso Not result.TabStop Then
      Return GetNextControl(currentControl:=result, isForward:=True, currentIndex:=currentIndex, limit:=limit)
    Else
      Return result
    End If
  End Function

  ''' <summary>
  ''' Unlike GetNextControl, this moves focus itself, visiting only tab stops, including nested
  ''' children, and wrapping past the last control.
  ''' </summary>
  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

End Class

End Namespace
