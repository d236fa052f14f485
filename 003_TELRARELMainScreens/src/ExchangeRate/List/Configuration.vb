' Drives the annual exchange rate list screen and wires its controls to the screen logic.
' Initialise checks the Admin permission, then builds the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View helpers, each given this Configuration so they share its
' state. ShowScreen clears cached lookup data with events suppressed and calls Refresh, which
' rebinds controls and filters when needed, decides whether the content panel shows, reloads the
' grid, runs the custom post-refresh hook and sets focus and filter panel layout. Failures in
' either stage go through SetAbortAndClose and are then reported by MainForm.ScreenCriticalError.
Option Explicit On

Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common
Imports TELRAREL.Common.CLASS_NAMES
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.SCREEN_NAMES
Imports TELRAREL.Common.Structures

Namespace ExchangeRate.List
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each helper is created only when its field is still Nothing, so a repeated Initialise reuses
    ''' the same instances instead of building new ones.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#Region " Properties "

    ''' <summary>
    ''' Refresh copies this into IsContentShowing once the filters are valid, so the content panel
    ''' stays hidden until it becomes True.
    ''' </summary>
    Property IsFilterButtonClicked As Boolean = False
    ''' <summary>
    ''' Set in Initialise by a DirectCast from the interface, so any other ISpawnParameters
    ''' implementation makes Initialise fail there.
    ''' </summary>
    Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Holds the result of the latest PostRefresh call, which Refresh inspects straight after
    ''' setting it.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult


    ''' <summary>
    ''' Returned as Object, so ActiveControl, GetNextControl and SelectNextControl called on it are
    ''' resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(
                                                RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

    ''' <summary>
    ''' Casts the base class field to this screen's Fields type; it gives Nothing until Initialise
    ''' has created it.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
      Get
        Return DirectCast(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control in the content panel is named exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region " Public Methods: Initialise "

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

      '------------------------------------------------
      'Re-initialise Configuration variables
      '------------------------------------------------
      IsInitialised = False
      ' Resets the abort flag so the Finally block below reacts only to failures raised during
      ' this run.
      ClearAbortAndClose()

      ScreenName = "ExchangeRate.List"

      ScreenTitle = "Annual Exchange Rates"

      '------------------------------------------------
      ' Security
      '------------------------------------------------
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        ' The early exit happens before the Try block, so no helpers are built and
        ' ScreenCriticalError is not called on this path.
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group",
                                   "Admin"),
                     "You do not have permission to access to this screen")
        Exit Sub
      End If
      Try


        '------------------------------------------------
        'Instantiate Configuration Objects
        '------------------------------------------------
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        ' The Controller must come after Fields and BusinessLogic, because its constructor
        ' subscribes handlers on Fields controls to BusinessLogic methods.
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        '------------------------------------------------
        'Initialise Fields
        '------------------------------------------------
        _customMethods.Initialise()

        Me.Fields.Tabs.SelectDefaultTab(True)

        _view.Initialise()

      Catch ex As ScreenDataException
        ' A ScreenDataException passes on its parameter text and user message, while any other
        ' exception is passed on alone.
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Applies the stored permission type to both import buttons, the grid tab, the grid save
    ''' button and the four filter controls.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .EditExcelImport_ExchangeRateButton.ControlPermissions.ApplyPermissionType()
        .ViewExchangeRateImportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .GridSaveButton.ControlPermissions.ApplyPermissionType()

        .CurrencyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .CalendarYearFilterComboBox.ControlPermissions.ApplyPermissionType()
        .FilterExchangeRateSourceIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .LastUpdatedDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()

      ' Refresh, called below, resumes drawing at the end of its normal path.
      Me.Fields.Tabs.SuspendDrawing()

      ' suppress triggering of events as the screen is reloaded

      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True


      ' Clearing the cached lookup items makes the filter combos and grid lookups load their data
      ' again.
      FILTER_PANEL_DATA.CurrencyID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.CalendarYear_CACHEITEM = Nothing
      FILTER_PANEL_DATA.FilterExchangeRateSourceID_CACHEITEM = Nothing

      Grid_DATA.CacheItem = Nothing
      Grid_DATA.CurrencyID_CACHEITEM = Nothing
      Grid_DATA.CalendarYear_CACHEITEM = Nothing
      Grid_DATA.ExchangeRateSourceID_CACHEITEM = Nothing
      Grid_DATA.TreasuryExchangeRateSourceID_CACHEITEM = Nothing

      ' The grid is cleared while events are suppressed, so handlers such as Grid_GridChanged do
      ' not fire for the emptied grid.
      Me.Fields.Grid.Clear()


      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' IsInitialised is still False here, having been reset in Initialise, so Refresh rebinds
      ' controls and filters and, without a spawn call value, keeps the content hidden. Setting it
      ' True afterwards means later Refresh calls rebind only when the binder is dirty.
      Refresh()
      Me.DataBinder.SetControlInitialValues()

      IsInitialised = True
    End Sub


    Public Overrides Sub Refresh()

      Try
        Me.Fields.Tabs.SuspendDrawing()

        ' ------------------------------------------------------------------
        ' 'PRE-REFRESH : Binding Data 
        ' ------------------------------------------------------------------
        If Not IsInitialised OrElse
           _dataBinder.IsDirty Then
          ' Controls are rebound only on the first refresh or after an edit has marked the binder
          ' dirty.
          _dataBinder.RefreshControls()
        End If

        If Not IsInitialised OrElse
           _dataBinder.IsDirty OrElse
           Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
          ' The main filters are also rebuilt when the cached filter panel data no longer matches
          ' the current Fields.
          _dataBinder.RefreshMainFilters()
        End If


        ' ------------------------------------------------------------------
        ' 'REFRESH : Change Visibility of GridVisibleControls, and Grid
        ' ------------------------------------------------------------------

        If Not _dataBinder.Filters_IsValid() OrElse
           ((Not SpawnParameters.HasSpawnCallValue AndAlso
           Not IsInitialised)) Then

          ' Don't show Content Panel and set to default grid tab if No valid filters or on first load with no filters
          IsContentShowing = False

          ' Hidden content always goes back to the default tab.
          Me.Fields.Tabs.SelectDefaultTab(False)

        Else
          'SpawnCall Visible Collapse
          If SpawnParameters.HasVisibleFilterSpawnCallValue Then
            ' Example: on first load with valid filters and a spawn call value, this branch runs,
            ' and a visible-filter spawn value forces the flag True so the content shows at once.
            ' On first load with no spawn call value, the branch above hides the content even when
            ' the filters are valid.
            Me.IsFilterButtonClicked = True
          End If

          IsContentShowing = Me.IsFilterButtonClicked
        End If

        '------------------------------------------------
        ' force show or hide the the GridVisibleControls
        ' SetContentPanelVisibility(False) will hide all child controls outside of this tab order list
        '------------------------------------------------
        SetContentPanelVisibility(IsContentShowing)
        ' Only the "Grid" tab has work. Grid data is reloaded only while the content shows, but
        ' grid permissions are refreshed either way.
        Select Case Me.Fields.Tabs.SelectedTab
          Case "Grid"

            If IsContentShowing Then
              ' ReGet the Grid after custom methods have changed the State
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If
            ' The grid reload can set the abort flag, and Exit Sub still runs the Finally block,
            ' which then reports the error.
            If IsAbortAndClose Then Exit Sub
            _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Change, Nothing)

          Case Else

        End Select

        ' ------------------------------------------------------------------
        ' RESET scrollbars (on content or filter panels)
        ' does not change children 
        ' ------------------------------------------------------------------
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

        ' ------------------------------------------------------------------
        ' Custom
        ' ------------------------------------------------------------------
        CustomMethodResult = _customMethods.PostRefresh()
        ' A PostRefresh result that marks a screen data exception is thrown so the Catch below
        ' aborts the screen; otherwise any message is shown in an OK box.
        If CustomMethodResult.IsScreenDataException Then
          Throw New ScreenDataException(CustomMethodResult)

        ElseIf CustomMethodResult.HasMessage Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
        End If

        ' ------------------------------------------------------------------
        ' Screen State
        '  NOTE: does not refresh all controls state. MUST use ControlPermissions
        ' ------------------------------------------------------------------
        _businessLogic.RefreshState()


        ' Runs after RefreshState so focus lands on a control in its final state.
        SelectInitialControl()

        If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If


        '------------------------------------------------------------------
        'Expand/Collapse Filter Panel
        '------------------------------------------------------------------
        If Me.IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
          ' The filter panel collapses only when content is showing and the auto-collapse setting
          ' is on; in every other case it expands, and both calls receive the content flag.
          RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If

        Me.Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException

        ' AFTER: on load error - when filtering
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally
        ' Clearing IsDirty stops the next Refresh from rerunning RefreshControls and
        ' RefreshMainFilters only because of the failed load. Grid permissions are then refreshed
        ' before the error is reported.
        If Me.IsAbortAndClose AndAlso
           Me.IsNotValidation Then
          Me.DataBinder.IsDirty = False ' required for OnLoad data retrival error
          Me.BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Change, Nothing)

          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub


#End Region

    ''' <summary>
    ''' Builds the layout through the View created in Initialise, so it depends on Initialise having
    ''' run.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function


    ''' <summary>
    ''' Key handling is left entirely to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' Fields and Tabs are checked because tab navigation can be asked for before Initialise has
      ' created them.
      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectPrevious()
      End If
    End Sub

    ''' <summary>
    ''' InitialControl is held by the base class; when it is Nothing, focus falls back to the first
    ''' filter control.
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
    ''' Walks through the content panel's tab order recursively, skipping controls whose TabStop is
    ''' False. currentIndex counts the steps: with a limit of 50, calls numbered 1 to 50 may search
    ''' and the 51st returns Nothing. It also returns Nothing when the panel reports no next
    ''' control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control,
                                   ByVal isForward As Boolean,
                                   Optional ByVal currentIndex As Integer = 0,
                                   Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If

      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
        Return GetNextControl(ctl, isForward, currentIndex, limit)
      Else
        Return ctl
      End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Unlike GetNextControl, this wraps past the last control and looks inside nested
      ' containers, visiting tab stops only.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starts the forward tab search from the collapse button inside the expanded filter panel, so
    ''' the tab stop after that button gets focus, wrapping if needed.
    ''' </summary>
    Friend Sub SelectFirstFilter()
      '------------------------------------------------
      'Select the First Filter Panel Child Control
      '------------------------------------------------
      CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Finds the content panel through the main form's dock rather than ScreenWindow. If it is not
    ''' found, neither its visibility nor the collapse button changes. The collapse button is
    ''' enabled only while content is visible.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

      With Me.Fields

        Dim content_panel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If content_panel IsNot Nothing Then
          content_panel.Visible = isVisible

          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied


          End If
        End If

      End With
    End Sub

  End Class

  ''' <summary>
  ''' Holds two read-only flags set only through the constructor; nothing stops both being True or
  ''' both False.
  ''' </summary>
  Public Structure State
    ReadOnly Property HasExchangeRateImport As Boolean
    ReadOnly Property HasNoExchangeRateImport As Boolean

    Sub New(HasExchangeRateImport As Boolean, HasNoExchangeRateImport As Boolean)
      ' Assigns the compiler-created backing fields of the read-only auto properties, which only a
      ' constructor may write.
      Me._HasExchangeRateImport = HasExchangeRateImport
      Me._HasNoExchangeRateImport = HasNoExchangeRateImport
    End Sub

  End Structure

  ''' <summary>
  ''' Exists only for its constructor, which subscribes BusinessLogic handlers to Fields control
  ''' events; the object keeps no reference to either of them.
  ''' </summary>
  Public Class Controller
    Sub New(config As Configuration)

      With config
        AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click

        AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


        AddHandler .Fields.EditExcelImport_ExchangeRateButton.Click, AddressOf .BusinessLogic.EDITEXCELIMPORT_EXCHANGERATEBUTTON_Click

        AddHandler .Fields.ViewExchangeRateImportButton.Click, AddressOf .BusinessLogic.VIEWEXCHANGERATEIMPORTBUTTON_Click

        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
        AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
        AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

        'Filter Panel Buttons
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        'Filter Panel Combo Boxes
        AddHandler .Fields.CurrencyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in each filter combo box or in the date picker runs FilterButton_Click,
        ' just as clicking the filter button does.
        AddHandler .Fields.CurrencyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


        AddHandler .Fields.CalendarYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CalendarYearFilterComboBox_SelectedValueChanged
        AddHandler .Fields.CalendarYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


        AddHandler .Fields.FilterExchangeRateSourceIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterExchangeRateSourceIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterExchangeRateSourceIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        'Filter Panel Date Buttons
        AddHandler .Fields.LastUpdatedDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastUpdatedDateFromFilterDatePicker_ValueChanged

        ' Leaving the date picker has its own handler, apart from ValueChanged.
        AddHandler .Fields.LastUpdatedDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.LastUpdatedDateFromFilterDatePicker_Leave


        AddHandler .Fields.LastUpdatedDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With
    End Sub
  End Class

End Namespace
