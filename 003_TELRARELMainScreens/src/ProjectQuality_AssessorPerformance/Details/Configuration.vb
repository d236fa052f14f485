' Hosts the QA assessor performance screen: it checks the "QA Reporting" permission, builds the
' screen's Fields, DataBinder, BusinessLogic, Controller and View, and drives each refresh.
' Initialise creates the collaborators once, ShowScreen clears cached filter and grid data, and
' Refresh then rebuilds the filters, decides whether content is shown and reloads only the grids
' of the selected tab. The Controller connects control events to BusinessLogic handlers, so it
' must be built after both of them. Exceptions in Initialise and Refresh are routed through
' SetAbortAndClose and can end in a critical screen closure.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ContextMenuStrips
Imports RalnoRo.WinForms.Controls.Grids

Imports RalnoRo.WinForms.Settings

Namespace ProjectQuality_AssessorPerformance.Details
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  ''' <summary>
  ''' The collaborators are created only in Initialise, and only while still Nothing, so
  ''' re-initialising reuses the same instances.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' Set True only around the programmatic tab-filter updates in Refresh, and reset straight after
  ''' each of them.
  ''' </summary>
  Private _IsScreenTabFilterRefreshInProgress As Boolean = False
  Public Property IsScreenTabFilterRefreshInProgress As Boolean
    Get
      Return _IsScreenTabFilterRefreshInProgress
    End Get
    Set(value As Boolean)
      _IsScreenTabFilterRefreshInProgress = value
    End Set
  End Property

  Private _ProjectQuality_ReportTab_IsInitialised As Boolean = False
  Public Property ProjectQuality_ReportTab_IsInitialised As Boolean
    Get
      Return _ProjectQuality_ReportTab_IsInitialised
    End Get
    Set(value As Boolean)
      _ProjectQuality_ReportTab_IsInitialised = value
    End Set
  End Property

  ''' <summary>
  ''' Starts True, so the first Refresh with valid filters shows the content even before the filter
  ''' button is pressed.
  ''' </summary>
  Private _IsFilterButtonClicked As Boolean = True
  Public Property IsFilterButtonClicked As Boolean
    Get
      Return _IsFilterButtonClicked
    End Get
    Set(value As Boolean)
      _IsFilterButtonClicked = value
    End Set
  End Property

  Private _SpawnParameters As SpawnParameters
  Public Property SpawnParameters As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(Value As SpawnParameters)
      _SpawnParameters = Value
    End Set
  End Property

  Friend ReadOnly Property Screen
    Get
      Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

  Friend Shadows ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property

  ''' <summary>
  ''' Compares the focused control's name with the literal "CancelButton", so it depends on that
  ''' control keeping this name.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  ''' <summary>
  ''' Resets the initialised flags and any earlier abort state before anything else, so a
  ''' re-initialised screen starts its first Refresh from scratch.
  ''' </summary>
  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    Me.IsInitialised = False
    ProjectQuality_ReportTab_IsInitialised = False

    ClearAbortAndClose()

    ScreenName = "ProjectQuality_AssessorPerformance.Details"
    ScreenTitle = "QA Assessor Performance"

    'set initial permissions
    Dim PermissionType As RalnoRo.WinForms.Security.PermissionType
    PermissionType = WFSV.CurrentUser.SecurityContext.GetPermissionType("QA Reporting", False)
    ' Denied access returns before any collaborator is created, so Fields and the other
    ' collaborators may still be Nothing after this call.
    If PermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "QA Reporting"), "You do not have permission to access to this screen")
      Return
    End If

    Try
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      ' The Controller constructor reads Fields.Tabs and BusinessLogic to attach handlers, so it
      ' must follow the Fields and BusinessLogic lines. Because it is only built when Nothing,
      ' repeated Initialise calls do not subscribe the handlers twice.
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)


      'select the default tab
      Me.Fields.Tabs.SelectDefaultTab(True)

      ' Runs after the default tab is selected, so the view is initialised with that tab already
      ' active.
      _view.Initialise()
    Catch ex As TELRAREL.Common.Structures.ScreenDataException

      ' ScreenDataException supplies its parameter text and user message to the abort; any other
      ' exception is passed on its own.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception

      SetAbortAndClose(ex)
    Finally

      'perform a critical screen closure if it is required
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  ''' <summary>
  ''' Each listed control applies its own permission type: the two export buttons, both tabs, both
  ''' date filters and the completed-by combo box.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .ExportProjectQuality_ByAssessorButton.ControlPermissions.ApplyPermissionType()
      .ExportProjectQuality_AssessorBreakdownButton.ControlPermissions.ApplyPermissionType()
      .ProjectQuality_ByAssessorTab.ControlPermissions.ApplyPermissionType()
      .ProjectQuality_ReportTab.ControlPermissions.ApplyPermissionType()
      .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .ProjectQuality_Report_CompletedByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()

    Fields.Tabs.SuspendDrawing()

    ' The combo value and both grids are cleared with WFSV.IsSuppressEvents raised, and the flag
    ' is lowered again before Refresh so that refresh runs with events enabled.
    WFSV.IsSuppressEvents = True
    TAB_PROJECTQUALITY_REPORT_FILTER_DATA.CompletedByUID_CACHEITEM = Nothing : Me.Fields.ProjectQuality_Report_CompletedByUIDFilterComboBox.SelectedValue = Nothing
    ProjectQuality_ByAssessorGrid_DATA.CacheItem = Nothing : Me.Fields.ProjectQuality_ByAssessorGrid.Clear()
    ProjectQuality_ReportGrid_DATA.CacheItem = Nothing : Me.Fields.ProjectQuality_ReportGrid.Clear()
    WFSV.IsSuppressEvents = False

    Refresh()

    ' Set only after the first Refresh, so Refresh's first-run branches (main filter refresh,
    ' spawn filter flag and spawn tab selection) act on this pass.
    Me.IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()
      'refresh the main filters if the screen is yet to be initialised, is dirty or the current filter setting is not valid
      If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
        _dataBinder.RefreshMainFilters()
      End If

      ' Invalid filters hide the content and send the user back to the default tab; no grid is
      ' then loaded, because the grid refreshes below require IsContentShowing.
      If Not _dataBinder.Filters_IsValid Then
        Me.IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        'set filters shown if first initialisation
        If Not Me.IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
          IsFilterButtonClicked = True
        End If

        ' For example, on a first show with valid filters, IsFilterButtonClicked is still True
        ' from its default, so the content is shown.
        Me.IsContentShowing = IsFilterButtonClicked
      End If

      'Set the visibility of the Content Panel
      SetContentPanelVisibility(Me.IsContentShowing)

      ' On the first refresh only, the spawn parameters can open the Report tab and preselect the
      ' completed-by user, with the in-progress flag raised while the combo value is set.
      If Not IsInitialised AndAlso SpawnParameters.IsProjectQuality_ReportTab Then
        Me.Fields.Tabs.SelectTab("ProjectQuality_Report")
        IsScreenTabFilterRefreshInProgress = True
        If SpawnParameters.ProjectQuality_Report_CompletedByUID IsNot Nothing Then Me.Fields.ProjectQuality_Report_CompletedByUIDFilterComboBox.SelectedValue = SpawnParameters.ProjectQuality_Report_CompletedByUID
        IsScreenTabFilterRefreshInProgress = False
      End If

      ' Only the selected tab's grids are refreshed here; the other tab is left untouched.
      Select Case Fields.Tabs.SelectedTab
        Case "ProjectQuality_ByAssessor"
          If IsContentShowing Then _businessLogic.RefreshGrids_ProjectQuality_ByAssessorTab(Nothing, Nothing)
          ' Exit Sub still passes through the Finally block, so the critical-closure check runs,
          ' but the remaining refresh steps are skipped.
          If IsAbortAndClose Then Exit Sub

        Case "ProjectQuality_Report"
          IsScreenTabFilterRefreshInProgress = True
          ' The report tab filters are rebuilt on the tab's first visit or whenever its current
          ' filter is not valid.
          If Not ProjectQuality_ReportTab_IsInitialised OrElse Not TAB_PROJECTQUALITY_REPORT_FILTER_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshTabFilters_ProjectQuality_ReportTab()
          IsScreenTabFilterRefreshInProgress = False
          If IsContentShowing Then _businessLogic.RefreshGrids_ProjectQuality_ReportTab(Nothing, Nothing)
          If IsAbortAndClose Then Exit Sub
          ' Marked initialised only after its grids loaded without an abort, so a failed first
          ' load repeats the filter refresh next time.
          ProjectQuality_ReportTab_IsInitialised = True
      End Select

      ' ResetScrollbars
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
      ' Other assignments
      _businessLogic.RefreshState()
      SelectInitialControl()

      ' The main menu items are refreshed only when the RENNONOR helper flag asks for it.
      If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      ' The filter panel is collapsed only when content is shown and the auto-collapse setting is
      ' on; in every other case it is expanded.
      If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If


      Fields.Tabs.ResumeDrawing()

    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      ' Same error routing as Initialise, but the critical closure also requires IsNotValidation.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      'perform a critical screen closure if it is required
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  ''' <summary>
  ''' Builds the screen layout through View.CreateScreen.
  ''' </summary>
  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

  ''' <summary>
  ''' Key handling is delegated entirely to BusinessLogic.
  ''' </summary>
  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  ''' <summary>
  ''' Guarded against Fields or Tabs being Nothing, as happens when Initialise returned on denied
  ''' access before the collaborators were created.
  ''' </summary>
  Public Overrides Sub SelectNext()

    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext
  End Sub

  Public Overrides Sub SelectPrevious()

    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious
  End Sub

  ''' <summary>
  ''' Falls back to the first filter control when no initial control is set.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else

      SelectFirstFilter()
    End If
  End Sub

  ''' <summary>
  ''' Recursively skips controls whose TabStop is False. The depth is counted in currentIndex, which
  ''' is raised before the limit check: the first call makes it 1, and at the default limit of 50
  ''' the 51st call returns Nothing. Nothing is also returned when the content panel has no next
  ''' control.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control,
                                        ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

    currentIndex += 1

    If currentIndex > limit Then Return Nothing

    Dim NextControl As System.Windows.Forms.Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    If NextControl IsNot Nothing AndAlso Not NextControl.TabStop Then

      Return GetNextControl(currentControl:=NextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)

    Else

      Return NextControl
    End If
  End Function

  Friend Sub SelectNextControl(
                                    ByVal currentControl As System.Windows.Forms.Control,
                                    ByVal isForward As Boolean)

    ' Moves only between tab-stop controls, includes nested children, and wraps from the last
    ' control back to the first.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starts from the collapse button on the expanded filter panel and moves forward, wrapping, to
    ' the next tab-stop control.
    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

  ''' <summary>
  ''' When the content panel is not found in the dock, neither its visibility nor the collapse
  ''' button permission changes. Otherwise the collapse button has Full permission while the content
  ''' is visible and AccessDenied while it is hidden.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
    With Me.Fields
      Dim OurlayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      If OurlayoutPanel IsNot Nothing Then
        OurlayoutPanel.Visible = isVisible
        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
      End If
    End With
  End Sub

End Class
''' <summary>
''' Carries one flag that is set only through the constructor and is read-only afterwards.
''' </summary>
Public Structure State
  Public ReadOnly Property HasInvalidGrid As Boolean

  Public Sub New(ByVal HasInvalidGrid As Boolean)
    Me._HasInvalidGrid = HasInvalidGrid
  End Sub
End Structure
''' <summary>
''' Subscribes BusinessLogic handlers to the screen's control events once, at construction. The
''' Enter key on either date picker reuses FilterButton_Click, so pressing it applies the filters
''' just as the filter button does.
''' </summary>
Public Class Controller
  Public Sub New(ByVal config As Configuration)
    With config
      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

      AddHandler .Fields.ExportProjectQuality_ByAssessorButton.Click, AddressOf .BusinessLogic.ExportProjectQuality_ByAssessorButton_Click
      AddHandler .Fields.ExportProjectQuality_AssessorBreakdownButton.Click, AddressOf .BusinessLogic.ExportProjectQuality_AssessorBreakdownButton_Click

      AddHandler .Fields.ProjectQuality_ByAssessorGrid.ButtonClick, AddressOf .BusinessLogic.ProjectQuality_ByAssessorGrid_ButtonClick
      AddHandler .Fields.ProjectQuality_ByAssessorGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectQuality_ByAssessorGrid_RowDoubleClick

      AddHandler .Fields.ProjectQuality_ReportGrid.ButtonClick, AddressOf .BusinessLogic.ProjectQuality_ReportGrid_ButtonClick
      AddHandler .Fields.ProjectQuality_ReportGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectQuality_ReportGrid_RowDoubleClick

      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
      AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
      AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
      AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
      AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ProjectQuality_Report_CompletedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectQuality_Report_CompletedByUIDFilterComboBox_SelectedValueChanged
    End With
  End Sub
End Class
End Namespace
