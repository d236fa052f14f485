Imports RalnoRo.WinForms.Base

Namespace TaxReturn_PendingProforma.List

  ''' <summary>
  ''' Holds the screen's parts, which are created once in Initialise and reused on later calls, so
  ''' state in Fields and DataBinder carries over between showings.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As TaxReturn_PendingProforma.List.View
    Private _dataBinder As TaxReturn_PendingProforma.List.DataBinder
    Private _businessLogic As TaxReturn_PendingProforma.List.BusinessLogic
    Private _controller As TaxReturn_PendingProforma.List.Controller

    Private _IsFilterButtonClicked As Boolean

    Private _SpawnParameters As SpawnParameters

    Public Sub New()
      ' Defaults to True, so content appears as soon as the filters are valid, without a Filter
      ' click.
      Me.IsFilterButtonClicked = True

    End Sub

    ''' <summary>
    ''' Whether the Filter button has been clicked by the user and has thus
    ''' obtained all subsequent processing and showing of content.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(ByVal value As Boolean)
        _IsFilterButtonClicked = value
      End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    ''' <summary>
    ''' Untyped, so calls on it are late bound. It returns the content panel looked up by id on each
    ''' access.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic As TaxReturn_PendingProforma.List.BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder As TaxReturn_PendingProforma.List.DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields As TaxReturn_PendingProforma.List.Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' Compares the focused control by name, so renaming the button changes this result.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

#Region "IConfiguration Interface"

    ''' <summary>
    ''' Initialising must take place at the time of creating the configuration so that the screen
    ''' name, title and navigate data are known, in order so that the menu system can be
    ''' initialised and work with permissions (i.e. so that the application can call this
    ''' method before calling the ShowScreen() method BUT instead this method must be called
    ''' within the ShowScreen() method.
    ''' Note : If not overridden then this will occur within the Base.Configuration.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      ' The resetting of the IsInitialised flag is essential as otherwise it will use the previous
      ' instance and therefore inadvertently use its data.
      Me.IsInitialised = False

      ' Must call, otherwise any code which checks the IsAbortAndClose in the nth call would still
      ' evaluate True after failing once (e.g. access denied and screen not to inadvertently close
      ' before it appears).
      ClearAbortAndClose()

      Me.ScreenName = "TaxReturn_PendingProforma.List"
      Me.ScreenTitle = "Pending Proforma TDOs"
      'check for permissions
      If (RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("CCH Tax Return Import Log", False) = RalnoRo.WinForms.Security.PermissionType.Denied) Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "CCH Tax Return Import Log"), "You do not have permission to access to this screen")
      Else
        Try
          ' Fields is created first, and Controller after Fields and BusinessLogic, because its
          ' constructor attaches handlers to both.
          If _fields Is Nothing Then
            _fields = New TaxReturn_PendingProforma.List.Fields(Me)
          End If
          If _dataBinder Is Nothing Then
            _dataBinder = New TaxReturn_PendingProforma.List.DataBinder(Me)
          End If
          If _businessLogic Is Nothing Then
            _businessLogic = New TaxReturn_PendingProforma.List.BusinessLogic(Me)
          End If
          ' The Nothing check keeps a repeat Initialise from attaching every event handler a
          ' second time.
          If _controller Is Nothing Then
            _controller = New TaxReturn_PendingProforma.List.Controller(Me)
          End If
          If _view Is Nothing Then
            _view = New TaxReturn_PendingProforma.List.View(Me)
          End If

          Fields.Tabs.SelectDefaultTab(True)
          _view.Initialise()
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
          SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          SetAbortAndClose(ex)
        Finally
          'determine whether the screen should be terminated
          If Me.IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
          End If
        End Try
      End If

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ExportReportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .GridSaveButton.ControlPermissions.ApplyPermissionType()
        .TaxYearFilterComboBox.ControlPermissions.ApplyPermissionType()
        .OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ClientStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .TaxContactUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' The order of steps matters. Events stay suppressed while the cached filter items and grid
    ''' are cleared, so change handlers do not react to the reset.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Me.Fields.Tabs.SuspendDrawing()
      'NOTE: the order of operations is important on a screen call
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

      'reset the fields
      TaxReturn_PendingProforma.List.FILTER_PANEL_DATA.TaxYear_CACHEITEM = Nothing
      TaxReturn_PendingProforma.List.FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
      TaxReturn_PendingProforma.List.FILTER_PANEL_DATA.ClientStatusID_CACHEITEM = Nothing
      TaxReturn_PendingProforma.List.FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = Nothing
      TaxReturn_PendingProforma.List.Grid_DATA.CacheItem = Nothing
      Me.Fields.Grid.Clear()

      'Change these toggles immediately so that data and notifications are suppressed until required later.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, so it takes its first-call branches: the
      ' main filters are reloaded and a spawn filter value can force content on.
      Refresh()

      'Flag that all initialisation is complete.
      Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try
        Me.Fields.Tabs.SuspendDrawing()
        'Determine and set the correct tab focus 
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Invalid filters always hide the content and leave the filter panel showing, whatever
        ' IsFilterButtonClicked says.
        If Not _dataBinder.Filters_IsValid Then
          Me.IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab(False)
          'this will show the filter panel
        Else
          ' This applies on the first refresh only. A spawn call carrying a visible filter value
          ' shows content without waiting for a Filter click.
          If Not IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
            Me.IsFilterButtonClicked = True
          End If
          Me.IsContentShowing = Me.IsFilterButtonClicked
        End If

        'Determine and set the control availability.
        SetContentPanelVisibility(IsContentShowing)

        Select Case Me.Fields.Tabs.SelectedTab

#Region "Grid Tab"
          Case "Grid"
            ' Grid data is reloaded only while content is showing, but grid permissions are
            ' refreshed either way.
            If IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab()
            End If

            ' Exit Sub skips the remaining steps, including ResumeDrawing. The Finally block still
            ' runs.
            If IsAbortAndClose Then
              Exit Sub
            Else
              _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Show)
            End If

#End Region 'GridTab
        End Select
        'Reset the scrollbars so no invisible items are selected.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        'NOTE: this MUST be done here so that all code which requires the toolbar buttons to be present is handled correctly.
        _businessLogic.RefreshState()

        Me.SelectInitialControl()

        'Refresh the application menu on any screen refresh.
        If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        ' The panel collapses only when content is showing and auto-collapse is on. In every other
        ' case it is expanded.
        If Me.IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If
        Me.Fields.Tabs.ResumeDrawing()

      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        'determine whether the screen should be terminated
        If IsAbortAndClose AndAlso IsNotValidation Then
          Me.DataBinder.IsDirty = False
          Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Show)
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      'Populate All Controls On The Tabs etc.
      Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub
    Public Overrides Sub SelectNext()
      If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
        Me.Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
        Me.Fields.Tabs.SelectPrevious()
      End If
    End Sub


#End Region 'IConfiguration Interface

#Region "Screen Specific Code"

    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

    ''' <summary>
    ''' Skips controls with TabStop False by recursing. After the first skip, the search always runs
    ''' forward whatever isForward was. Returns Nothing when no control follows or when more than
    ''' limit lookups are needed. With the default of 50, the 51st call gives up.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      'If it gets to this many iterations then there is a problem
      If currentIndex > limit Then
        Return Nothing
      Else
        Dim activeControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        'If this is a tabstop = false control, such as a Panel or grid, then start recursing
        If activeControl IsNot Nothing AndAlso activeControl.TabStop = False Then
          Return GetNextControl(activeControl, True, currentIndex, limit)
        Else
          Return activeControl
        End If
      End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Tab stops only, nested children included, and wraps from the last control to the first.
      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' The search starts after the collapse button, so focus lands on the first tab-stop control
      ' after it in the expanded filter panel.
      DirectCast(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Displays the Content Panel or the Filter Panel depending on the value of
    ''' the IsVisible parameter.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields
        Dim lp As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        If (lp IsNot Nothing) Then
          CType(lp, Control).Visible = isVisible
          If (isVisible) Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
          End If
        End If
      End With
    End Sub

#End Region 'Screen Specific Code

  End Class

End Namespace
