' Holds the help-text list screen's state and builds its parts. Initialise checks the screen
' permission, then creates Fields, DataBinder, BusinessLogic, Controller and View, each only once.
' Controller must follow Fields and BusinessLogic because its constructor wires their events.
' ShowScreen clears cached data and the grid, then calls Refresh. Refresh reloads filters when
' needed, decides whether results show, refreshes the selected tab, and sets focus and the
' filter-panel state. Errors are recorded with SetAbortAndClose and routed to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Enums

Namespace HelpText.List
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#Region "Properties"

    ''' <summary>
    ''' True once the user has applied the filters; Refresh copies it into IsContentShowing, and
    ''' filter edits reset it to False.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False
    Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Internal Hierarchy"

    ''' <summary>
    ''' Returned as Object, so GetNextControl, SelectNextControl and ActiveControl are late-bound
    ''' calls on the content panel.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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

    Friend Shadows ReadOnly Property Fields As Fields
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

#Region "Set Permissions"

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .GridTab.ControlPermissions.ApplyPermissionType()
        .ScreenIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .HasHelpTextFilterCheckBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
#End Region

#Region "Initialisation"

    ''' <summary>
    ''' With Denied permission the method returns before any part is built or the view is
    ''' initialised.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      IsInitialised = False
      ClearAbortAndClose()
      ScreenName = "HelpText.List"
      ScreenTitle = Screens.HelpText.Form_Captions.SCREEN_TITLE
      If WFSV.CurrentUser.SecurityContext.GetPermissionType(Screens.HelpText.Form_Captions.SCREEN_POINT_NAME) = PermissionType.Denied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", Screens.HelpText.Form_Captions.SCREEN_POINT_NAME),
                     "You do not have permission to access to this screen", NameOf(Initialise))
        Exit Sub
      End If

      Try
        ' Parts are created on the first Initialise and reused on later calls.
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

        Fields.Tabs.SelectDefaultTab()

        _view.Initialise()

      Catch ex As ScreenDataException

        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try


    End Sub

#End Region

#Region "Initilising and Refreshing the Screens Data and Controls"

    ''' <summary>
    ''' Events are suppressed while the caches and grid are cleared. IsInitialised is set only after
    ''' Refresh, so that first Refresh always reloads the filters and applies the first-run
    ''' visibility rule.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()
      WFSV.IsSuppressEvents = True
      FILTER_PANEL_DATA.ScreenID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing

      Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False
      Me.Refresh()
      MyBase.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        ' Filters reload on the first Refresh, when the binder is dirty, or when the cached
        ' filter-panel data fails validation.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Content stays hidden when the filters are invalid, or on the first Refresh of a screen
        ' opened without spawn values. Otherwise it shows if Filter was pressed or the spawn call
        ' carried visible filter values. For example, opening with a visible filter value sets
        ' IsFilterButtonClicked, and the grid loads at once.
        If Not _dataBinder.Filters_IsValid OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          If SpawnParameters.HasVisibleFilterSpawnCallValue Then
            IsFilterButtonClicked = True
          End If
          IsContentShowing = IsFilterButtonClicked

        End If

        SetContentPanelVisibility(IsContentShowing)

        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If
            ' If the grid refresh aborted, this skips the focus and panel changes; Finally still
            ' reports the error.
            If IsAbortAndClose Then Exit Sub
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' The filter panel collapses automatically only when results are showing and
        ' WFSV.IsAutoCollapseFilterPanel is set.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Fields.Tabs.ResumeDrawing()
      Catch ex As ScreenDataException

        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        ' Unlike the other handlers, this one routes to the critical-error path only when
        ' IsNotValidation also holds.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

#End Region

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If

    End Sub

#Region "Form Functions"

#End Region

#Region "Tabs"

#End Region

    ''' <summary>
    ''' Skips controls without TabStop, and every recursive step moves forward whatever isForward
    ''' was. currentIndex counts the steps, so with the default limit of 50 the method returns
    ''' Nothing on the 51st step.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control
      currentIndex = currentIndex + 1
      If currentIndex > limit Then Return Nothing
      Dim _nextControl As Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)
      If _nextControl IsNot Nothing AndAlso Not _nextControl.TabStop Then
        Return GetNextControl(_nextControl, True, currentIndex, limit)
      Else
        Return _nextControl
      End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Selects the first tab-stop control after the collapse button inside the expanded filter
      ' panel, looking through nested controls and wrapping around.
      DirectCast(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Windows.Forms.Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Returns without any change when the dock has no content panel. The collapse button is
    ''' enabled only while content is visible.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields
        Dim contentPanel As LayoutPanel
        contentPanel = MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        If contentPanel Is Nothing Then Exit Sub
        contentPanel.Visible = isVisible
        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If
      End With
    End Sub
  End Class

End Namespace
