' Acts as the hub of the QA To Do list screen and implements the base screen lifecycle. Initialise
' checks access and then creates the screen's parts once. ShowScreen clears cached filter and grid
' data with events suppressed, runs the first Refresh and only then marks the screen initialised.
' Refresh reloads filters when needed and decides content visibility from filter validity and
' IsFilterButtonClicked. It reloads the grid on the Grid tab and restores focus and the filter
' panel state. Controller, in the same file, binds BusinessLogic handlers to field events once,
' when it is constructed.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace ProjectQuality.List

  Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region "Attributes"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region

#Region "Properties"

    ''' <summary>
    ''' Starts True so that, after the first load, valid filters show the content without pressing
    ''' Filter.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    Friend ReadOnly Property Screen
      Get
        ' The content panel, used as the container for the focus helpers below.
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
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Compares the name of the content panel's active control.
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property


#End Region

#Region "Overriden Methods"

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

      Me.SpawnParameters = spawnParameters

      IsInitialised = False
      ClearAbortAndClose()
      ScreenName = "ProjectQuality.List"
      ScreenTitle = "QA To Do"

      ' A Hidden permission for the QA To Do group denies access and returns before any part is
      ' created.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("QA To Do", False) = PermissionType.Hidden Then

        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "QA To Do"), "You do not have permission to access to this screen")

        Return

      End If

      Try

        ' Fields is created first and each part only once, so a repeated Initialise reuses the
        ' existing parts. Controller comes after BusinessLogic because it binds to its members.
        If _fields Is Nothing Then _fields = New Fields(Me)

        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

        If _controller Is Nothing Then _controller = New Controller(Me)

        If _view Is Nothing Then _view = New View(Me)

        _customMethods.Initialise()

        ' The default tab is chosen before the view initialises.
        Fields.Tabs.SelectDefaultTab(True)

        _view.Initialise()

      Catch sdex As ScreenDataException

        SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .GridTab.ControlPermissions.ApplyPermissionType()

        .QualityTeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      Fields.Tabs.SuspendDrawing()

      ' Events are suppressed so that clearing caches and the grid does not fire handlers such as
      ' the filter combo's change handler.
      WFSV.IsSuppressEvents = True

      FILTER_PANEL_DATA.QualityTeamMemberUID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False

      Refresh()

      ' IsInitialised is set only after the first Refresh, so that refresh reloads the filters
      ' unconditionally and can use the spawn parameters.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

        ' Filters are reloaded on the first load, when the binder is dirty, or when the filter
        ' cache is invalid.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then

          _dataBinder.RefreshMainFilters()

        End If

        If Not _dataBinder.Filters_IsValid Then

          ' With invalid filters, the content is hidden and the default tab is reselected whatever
          ' the flag says.
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)

        Else

          ' On the first load only, a filter value passed by the spawning screen forces the
          ' content to show, as if Filter had been pressed.
          If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True

          IsContentShowing = IsFilterButtonClicked

        End If

        SetContentPanelVisibility(IsContentShowing)

        Select Case Fields.Tabs.SelectedTab

          Case "Grid"

            ' The grid loads only when content is showing. An abort during the load skips focus
            ' and panel handling, but Finally still runs.
            If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

            If IsAbortAndClose Then Return

        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' Showing content collapses the filter panel only when auto-collapse is set; otherwise the
        ' panel is expanded.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then

          App.MainForm.CollapseFilterPanel(IsContentShowing)

        Else

          App.MainForm.ExpandFilterPanel(IsContentShowing)

        End If

        Fields.Tabs.ResumeDrawing()


      Catch sdex As ScreenDataException

        SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        ' The critical-error screen is raised only for an abort that is also flagged as not a
        ' validation error.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel

      Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then

        Fields.Tabs.SelectNext()

      End If

    End Sub

    Public Overrides Sub SelectPrevious()

      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then

        Fields.Tabs.SelectPrevious()

      End If

    End Sub

    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then

        InitialControl.Focus()
        InitialControl.Select()

      Else

        SelectFirstFilter()

      End If

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Finds the next control and recursively skips controls without TabStop. currentIndex counts
    ''' the calls, so with limit 50 the 51st call returns Nothing instead of looping.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then

        Return GetNextControl(nextControl, True, currentIndex, limit)

      End If

      Return nextControl

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

      ' Wraps and searches nested containers, so focus stays within the content panel.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstFilter()

      ' Focuses the first tab stop after the collapse button in the expanded filter panel.
      CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub


    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

      With Fields

        ' If the content panel is not found, neither visibility nor the collapse button changes.
        Dim lp As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If lp IsNot Nothing Then

          lp.Visible = isVisible

          If isVisible Then

            ' The collapse button is offered only while content is visible.
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

          Else

            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden

          End If

        End If

      End With

    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Subscribes the handlers once per construction; Enter in the team member filter runs the same
  ''' handler as the Filter button.
  ''' </summary>
  Public Class Controller

    Public Sub New(config As Configuration)

      With config

        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.QualityTeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QualityTeamMemberUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.QualityTeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With

    End Sub

  End Class

End Namespace
