' Sets up and drives the rental-period list screen: it creates and owns the fields, data binder,
' business logic, controller and view, and sets the order of their refreshes. Initialise checks
' access and builds the collaborators once. ShowScreen clears cached data and the filter value,
' then calls Refresh. Refresh reloads controls and tab filters, then grids and button state. It
' raises IsScreenTabFilterRefreshInProgress while filters load, so BusinessLogic does not refresh
' the grid or state mid-load.
#Region " Imports "

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Imports System.ComponentModel

Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Layout.Panels

#End Region

Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#Region " Screen Flags "

    ''' <summary>
    ''' True only while Refresh rebuilds tab filters; BusinessLogic.RefreshGrids_MainTab and
    ''' RefreshState return early while it is set.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' Cleared by Initialise and set after the first Refresh that is not aborted; until then
    ''' Refresh always reloads the tab filters.
    ''' </summary>
    Public Property MainTab_IsInitialised As Boolean = False

    Public Property SpawnParameters As SpawnParameters

#End Region

    Friend Overloads Property IsCloseOnSave() As Boolean = False
    Friend Overloads Property IsResetOnSave() As Boolean = False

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

    Friend Overloads ReadOnly Property Fields() As Fields

      Get
        Return CType(_fields, Fields)
      End Get

    End Property

    ''' <summary>
    ''' Compares the active control's name with a literal, so it depends on the Cancel button
    ''' keeping that name.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overloads Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      IsInitialised = False
      MainTab_IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 620
      DialogHeight = 496

      ScreenName = "TaxReturn_CapitalGainPropertyRentalPeriod.Editor"
      ScreenTitle = "Real Property Rental Periods"


      ' The access check runs before any collaborator is built, so a denied user returns here with
      ' no fields or view created.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
        Return
      End If

      Try

        ' Each part is created only when missing, so a repeated Initialise reuses the existing
        ' ones; each constructor receives this configuration.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)


   Catch ex As ScreenDataException
     SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Initialise")
   Catch ex As Exception
     SetAbortAndClose(ex, , , , , , "Initialise")
   Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub


    Public Overrides Sub ApplyInitialPermissions()
      With Fields

        .Main_AddTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.ApplyPermissionType

        .Main_TaxCapitalGainPropertyIDFilterComboBox.ControlPermissions.ApplyPermissionType

      End With
    End Sub

    Public Overrides Sub ShowScreen()

      ' Caches and the filter combo are reset between setting and clearing WFSV.IsSuppressEvents,
      ' and Refresh runs only after it is cleared.
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem() = Nothing

      'MAIN_FILTER
      TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM() = Nothing
      Fields.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue = Nothing

      ' DEPENDENT DATAs
      Grid_DATA.CacheItem() = Nothing

      Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False (Initialise cleared it), so this first
      ' pass reloads controls and grid data. IsInitialised is set only at the end.
      Refresh()
      _dataBinder.SetControlInitialValues()
      IsCloseOnSave = False
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        ' Controls reload on the first pass, when the binder is dirty, or when SCREENDATA is no
        ' longer valid (ShowScreen clears its cache).
        If Not IsInitialised OrElse _dataBinder.IsDirty Then
          _dataBinder.RefreshControls()
        ElseIf Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True
        IsScreenTabFilterRefreshInProgress = True

        ' MAIN TAB
        ' TAB_MAIN_FILTER
        If Not MainTab_IsInitialised OrElse Not TAB_MAIN_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_MainTab()

        ' DEPENDENT DATAs

        IsScreenTabFilterRefreshInProgress = False

        ' LIST_GRIDs
        ' MAIN_TAB
        If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

        ' Exit Sub still runs Finally, so an abort raised during the grid refresh is handled
        ' there, and state, focus and menus are not refreshed.
        If IsAbortAndClose Then Exit Sub

        MainTab_IsInitialised = True

        _businessLogic.RefreshState()

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch ex As ScreenDataException
     SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Refresh")
   Catch ex As Exception
     SetAbortAndClose(ex, , , , , , "Refresh")
   Finally
        ' Unlike the other handlers, escalation here also requires IsNotValidation.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel

      Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      End If

    End Sub

    ''' <summary>
    ''' Returns the next control in tab order on the screen that is a tab stop.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      ' Counts each step: with the default limit of 50, a run of 50 non-tab-stop controls ends the
      ' search with Nothing instead of recursing further.
      currentIndex += 1
      If currentIndex > limit Then Return Nothing
      Dim result As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If result IsNot Nothing _
      AndAlso Not result.TabStop Then Return GetNextControl(currentControl:=result, isForward:=True, currentIndex:=currentIndex, limit:=limit)
      Return result
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Unlike GetNextControl, this lets the form wrap around and include nested controls,
      ' stopping only on tab stops.
      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

  End Class

End Namespace
