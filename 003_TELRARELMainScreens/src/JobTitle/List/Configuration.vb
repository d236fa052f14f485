Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace JobTitle.List
  ''' <summary>
  ''' Screen configuration of the job titles list. It owns the fields, data binder, business logic,
  ''' controller and view, each created once per instance and reused when Initialise runs again.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each part is created the first time Initialise runs and then kept. GetScreenView, KeyDown
    ''' and Refresh use these fields without null checks, so Initialise must complete before any of
    ''' them is called.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#Region " Properties "

    ''' <summary>
    ''' Set True by FilterButton_Click or by a visible-filter spawn value. It is reset to False by
    ''' ClearFilterButton_Click and by the active-filter checkbox. When the filters are valid,
    ''' Refresh shows content exactly when this is True.
    ''' </summary>
    Property IsFilterButtonClicked As Boolean = False
    ''' <summary>
    ''' Replaced on every Initialise, and with a fresh empty instance by ClearFilterButton_Click;
    ''' Refresh reads both of its flags on each run.
    ''' </summary>
    Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' Typed as Object, so members such as ActiveControl and GetNextControl are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        ' The content panel, found by its CONTENT_PANEL id. It is late bound, and both
        ' GetNextControl and SelectNextControl call into it.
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
        ' _fields belongs to the base class; this casts it to this screen's Fields type. It is
        ' Nothing until Initialise creates it.
        Return DirectCast(_fields, Fields)
      End Get
    End Property

#End Region

#Region " Public Methods: Initialise "

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
      ' This runs outside the Try, so a spawn object of another ISpawnParameters type throws
      ' InvalidCastException that the handlers below never see.
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

      ' Cleared so that the first Refresh after this call takes its first-load branches again;
      ' ShowScreen sets it back to True.
      IsInitialised = False
      ' An earlier abort does not carry over into this run.
      ClearAbortAndClose()

      ScreenName = "JobTitle.List"
      ScreenTitle = "Job Titles"

      If WFSV.CurrentUser.SecurityContext.GetPermissionType("User Data Admin", False) = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "User Data Admin"), "You do not have permission to access to this screen")
        ' Leaves before any part is created, so IsInitialised stays False.
        Exit Sub
      End If
      Try
        ' The Controller wires handlers to Fields and BusinessLogic, so both exist before it.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        Me.Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()
      Catch ex As ScreenDataException
        ' ScreenDataException is caught first because it carries parameter text and a user
        ' message; the general handler passes only the exception.
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        ' Applies the stored permission of each control. Grid_RefreshControlPermissions later
        ' changes the modal permissions of Save and Cancel from the grid's dirty state.
        .GridTab.ControlPermissions.ApplyPermissionType()
        .GridCancelButton.ControlPermissions.ApplyPermissionType()
        .GridSaveButton.ControlPermissions.ApplyPermissionType()
        .IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .Grid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      Me.Fields.Tabs.SuspendDrawing()
      ' Events are suppressed while the cached items of an earlier showing are dropped.
      WFSV.IsSuppressEvents = True
      Grid_DATA.CacheItem = Nothing
      Grid_DATA.JobTitleGroupID_CACHEITEM = Nothing
      Me.Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      Refresh()
      ' Set only after the first Refresh, so that Refresh takes every first-load branch.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Me.Fields.Tabs.SuspendDrawing()
        ' The main filters reload on a first load, or when the data binder reports that they
        ' changed.
        If Not IsInitialised OrElse _dataBinder.IsDirty Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Example: on a first load with no spawn value, content stays hidden even when the filters
        ' are valid. If HasSpawnCallValue is set and the filters are valid, the Else branch runs
        ' instead. Content then shows only if the Filter button was clicked or a visible-filter
        ' spawn value is present.
        If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
          ' No content until valid filters are chosen, or on a first load without spawn values.
          IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab(False)
        Else
          ' Once set here, the flag stays True on later refreshes until Clear or the active-filter
          ' checkbox resets it.
          If SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True
          IsContentShowing = Me.IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)
        Select Case Me.Fields.Tabs.SelectedTab
          Case "Grid"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If
            ' If the grid load set the abort flag, Refresh stops before permissions are
            ' recomputed.
            If IsAbortAndClose Then Exit Sub
            ' This runs even when content is hidden, so the modal lock and the Save and Cancel
            ' states keep following Grid.IsDirty.
            _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Change, Nothing)
          Case Else
        End Select
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
        SelectInitialControl()
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' Auto-collapse applies only while content is showing. Otherwise the panel is expanded,
        ' which matches SetContentPanelVisibility denying the collapse button.
        If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If
        Me.Fields.Tabs.ResumeDrawing()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
          ' Clearing the dirty flag stops the next Refresh from reloading the main filters because
          ' of this failed run.
          Me.DataBinder.IsDirty = False
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

#End Region

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' The null checks let navigation keys arrive before Initialise has created Fields and Tabs.
      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' With no InitialControl, focus falls back to the first filter.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

    ''' <summary>
    ''' Walks forward or backward, skipping controls whose TabStop is False, by recursing with
    ''' currentIndex plus one. Example: if the next three controls are not tab stops, the fourth is
    ''' returned. Once currentIndex passes limit (50 by default), the method returns Nothing, and it
    ''' also returns Nothing when no next control exists.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing
      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, isForward, currentIndex, limit)
      Return ctl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Moves focus only among tab stops, includes nested children, and wraps from the last
      ' control back to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Searches forward from the collapse button inside the expanded filter panel, so focus lands
      ' on the first tab stop after that button.
      CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' The collapse button is denied while content is hidden, so the filter panel cannot be collapsed with
    ''' nothing behind it.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      ' When no content panel is found, nothing changes, including the collapse button's
      ' permission.
      Dim content_panel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      If content_panel IsNot Nothing Then
        content_panel.Visible = isVisible
        If isVisible Then
          Me.Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          Me.Fields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        End If
      End If
    End Sub

  End Class

End Namespace
