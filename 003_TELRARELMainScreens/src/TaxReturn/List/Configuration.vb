Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common.Enums
Imports RalnoRo.WinForms.Common.Helpers
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Layout.Panels

Namespace TaxReturn.List

''' <summary>
''' Handles all the configuration settings of the search TaxReturn screen.
''' Here we configure all classes responsible for the more specific roles and behaviour,
''' ie controller, view etc.
''' </summary>
''' <remarks></remarks>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Variables "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _IsFilterButtonClicked As Boolean

#End Region

#Region " Constructors "

    Public Sub New()
        ' Defaults to True, so the content shows on the first Refresh as soon as the filters are
        ' valid, without waiting for a Filter click.
        Me.IsFilterButtonClicked = True
    End Sub

#End Region

#Region " Properties"

    ''' <summary>
    ''' The flag comes from the initial spawnCall
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsFilterButtonClicked As Boolean
        Get
            Return _IsFilterButtonClicked
        End Get
        Set(value As Boolean)
            _IsFilterButtonClicked = value
        End Set
    End Property

    Private _SpawnParameters As SpawnParameters

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get

        Set(ByVal Value As SpawnParameters)
            _SpawnParameters = Value
        End Set
    End Property

    Friend ReadOnly Property Screen As Object
        Get
            ' The content panel is looked up by id on every access rather than being stored.
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

    Friend ReadOnly Property Fields() As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compared by control name, so renaming the cancel button changes this result.
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' InitialisesState the screen 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' IsInitialised stays False until ShowScreen ends. This makes the first Refresh reload the
        ' main filters and honour the spawn filter flag.
        Me.IsInitialised = False
        ' Clears any abort flag left by an earlier run, so the Finally below only reacts to
        ' failures from this call.
        ClearAbortAndClose()
        Me.ScreenName = "TaxReturn.List"
        Me.ScreenTitle = "TDO Submissions"
        ' The permission check runs before anything is built, so a denied user never gets Fields,
        ' handlers or a view.
        If _
            WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) =
            RalnoRo.WinForms.Security.PermissionType.AccessDenied _
            Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
                            "You do not have permission to access to this screen", "Initialise")
            Exit Sub

        End If

        Try
            ' Each helper is built only once, so calling Initialise again keeps the same instances
            ' and handlers. The order matters: the Controller reads Fields and BusinessLogic in
            ' its constructor.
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

            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs after either catch has set the abort flag, so every failure during setup is
            ' reported as a critical screen error.
            If IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the permissions at the start of the config when the controls are being initialised.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .AddTaxReturn_StartButton.ControlPermissions.ApplyPermissionType()
            .ExportReportButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()
            .FilterTaxReturnStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .TaxYearFilterComboBox.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FrontLoaderUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .SalesPersonUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    ''' <summary>
    ''' Called as its first loaded, clears the relevant bits 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ShowScreen()


        ' attempt both suspend drawing, apparently for a split second this is not showing
        ' any changes to the tabs, but it does flicker the screen, this might help, trying.
        Me.Fields.Tabs.SuspendDrawing()

        ' now we suppress events because events cause problems this is critical
        ' events must be supressed when ever clearing or reloading data.
        Settings.WFSV.IsSuppressEvents = True
        ' In this configuration we need to reset the cache items
        ' as we will always load the filter panel fields with the latest data
        FILTER_PANEL_DATA.FilterTaxReturnStatusID_CACHEITEM = Nothing
        ' Clearing these cache items forces every filter list to reload from current data each
        ' time the screen is shown.
        FILTER_PANEL_DATA.TaxYear_CACHEITEM = Nothing
        FILTER_PANEL_DATA.TaxReturnTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FrontLoaderUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.SalesPersonUID_CACHEITEM = Nothing

        ' The grid cache and rows are cleared while events are suppressed, so no selection or
        ' change handlers fire on the empty grid.
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()

        ' restore event handling
        Settings.WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, so it takes the first-load branches.
        ' The flag is only set once that Refresh is done.
        Me.Refresh()

        Me.IsInitialised = True

    End Sub

    ''' <summary>
    ''' Called when the form is shown the first time and subsequently with every click
    ''' of the toolbar filter button.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Refresh()

        Try
            ' attempt both suspend drawing, apparently for a split second this is not showing
            ' any changes to the tabs, but it does flicker the screen, this might help, trying.
            Me.Fields.Tabs.SuspendDrawing()

            ' Main filters reload on first load, after the data binder reports changes, or when
            ' the cached filter panel data no longer matches the fields.
            If (Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields)) Then
                ' reload main filters, client removal etc
                _dataBinder.RefreshMainFilters()
            End If

            ' With invalid filters the content stays hidden and the default tab is reselected,
            ' whatever the filter button flag says.
            If Not _dataBinder.Filters_IsValid() Then
                ' Critical data missing such as User Team, flag that
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                'get access to the flags raised in the visible filter spawn call
                If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    Me.IsFilterButtonClicked = True
                End If
                ' we have all the key data so we can show the content
                ' note that the expand/collapse filter panel toggle ensures
                ' that repeated calls are managed. ie The setting could be DO_REFRESH
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            ' set the visibility here so other operations know if the content is valid.
            Me.SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the selected tab is refreshed, and the Grid tab only while the content is
            ' showing.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"
                    ' we are on this tabs, refresh it
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                    ' Stops the refresh once the grid load has flagged an abort. The Finally below
                    ' still reports it.
                    If Me.IsAbortAndClose Then
                        Exit Sub
                    End If
            End Select

            ' remember that the form is not visible at this stage
            ' reset the scroll bar to the top
            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            ' Runs after the grid refresh, so the state reflects the rows just loaded.
            _businessLogic.RefreshState()

            ' sets the focus in first filter,  but also allows a spawn call parameter
            ' to be passed to set the focus on a specified control
            Me.SelectInitialControl()

            ' IF we are refreshing then update the screen header counts etc.
            If RENNONOR.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

            ' See if the filter panel should collapse
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                ' Only collapses when there is content to show and the user setting allows it.
                ' Otherwise the panel is expanded.
                RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If
            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Validation failures also set the abort flag, but only the other failures are
            ' reported as critical screen errors.
            If IsAbortAndClose AndAlso IsNotValidation Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Gets the view to call initialise to generate the layout.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetScreenView() As LayoutPanel
        ' Depends on Initialise having created the view first.
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' Passes the key down event along for processing.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <remarks></remarks>
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Moves down the tabs until the content is added. This method selects the first filter button, ie FilterSelectButton.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SelectNext()
        ' Guards against tab navigation arriving before Initialise has built Fields, or after it
        ' exited early on access denied.
        If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If
    End Sub

    ''' <summary>
    ''' Moves up the tabs until the content is added. This method always selects the last control on the main details screen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SelectPrevious()
        If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub

    ' These two routines search the tab order of the controls
    ' to make focus, but without the selected tab necessarily obtaining focus.
    ' If the focus is set on a control alone then all the keydown routines
    ' if included in a tab when the focus is there. The net effect is that the keydown
    ' events for the user control do not fire. To get around this the first tab should
    ' have the focus and then the relevant control can take focus, and still keep focus 
    ' when it appears. This routine always looks for the control lowest in the tab order
    ' but with a focus. This ensures that position 1 is always '.focused'. However 
    ' tabstop will also need to be true. At any point in the user process a click on any
    ' of the controls will focus/select the tab outer panel. This is how focus changes
    ' from one tab to another using this technique.

    ''' <summary>
    ''' Select the control that first had a . focused so the popup event works. 
    ''' If no spawn control is set, focus the first filter button.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SelectInitialControl()
        ' A control named by the spawn call takes priority. Otherwise focus goes to the first
        ' filter.
        If Not Me.InitialControl Is Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Recursively goes down the tab order to find the last focusable control, which will be CancelButton
    ''' The limit is to get out of an infinite loop if something is misconfigured in the screen layout and not focusable. 
    ''' </summary>
    ''' <param name="currentControl"></param>
    ''' <param name="isForward"></param>
    ''' <remarks></remarks>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        ' The count goes up before the check, so with the default limit of 50 there are at most 50
        ' lookups before Nothing is returned.
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If
        Dim nextControl As Control = _
            Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        ' Controls without TabStop are skipped by recursing from them. A Nothing result ends the
        ' search and is returned as is.
        If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
            Return Me.GetNextControl(nextControl, True, currentIndex, limit)
        Else
            Return nextControl
        End If
    End Function

    ''' <summary>
    ''' Does not SP the next control if it is disabled.
    ''' </summary>
    ''' <param name="currentControl"></param>
    ''' <remarks></remarks>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Only tab-stop controls are chosen, nested containers are searched, and wrap moves from
        ' the last control back to the first.
        Me.Screen.SelectNextControl(ctl:=currentControl, _
         forward:=isForward, _
         tabStopOnly:=True, _
         nested:=True, _
         wrap:=True)
    End Sub

    ''' <summary>
    ''' Does not SP the next control if it is disabled.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button and moves forward to the next tab-stop control inside
        ' the expanded filter panel, wrapping if needed. That control is the first filter.
        Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Sets the Filter Panel collapse button permission so that it can be disabled when
    ''' the screen is first shown.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        ' The collapse button is denied while the content is hidden, so the filter panel cannot be
        ' collapsed when there is nothing behind it.
        With Me.Fields
            Dim layoutPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If Not layoutPanel Is Nothing Then
                layoutPanel.Visible = isVisible
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Entitlement
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If

        End With
    End Sub

#End Region

End Class

#Region " State "

''' <summary>
''' Holds the state of the screen.
''' </summary>
''' <remarks></remarks>
Public Structure State

    ''' <summary>
    ''' A default State has this as False.
    ''' </summary>
    Private _HasNoGridData As Boolean

    Public ReadOnly Property HasNoGridData() As Boolean
        Get
            Return _HasNoGridData
        End Get
    End Property

    Public Sub New(ByVal HasNoGridData As Boolean)
        _HasNoGridData = HasNoGridData
    End Sub
End Structure

#End Region

''' <summary>
''' The Controller connects the events to the handlers
''' </summary>
''' <remarks></remarks>
Public Class Controller

#Region " Constructors "

    ''' <summary>
    ''' Needs Fields and BusinessLogic to exist already, so Initialise builds both before the
    ''' Controller. Pressing Enter in any filter runs the same FilterButton_Click as the filter
    ''' button.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.AddTaxReturn_StartButton.Click, AddressOf .BusinessLogic.ADDTAXRETURN_STARTBUTTON_Click
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            AddHandler .Fields.FilterTaxReturnStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterTaxReturnStatusIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterTaxReturnStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
            AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
            AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.TaxYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxYearFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TaxYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.TaxReturnTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxReturnTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TaxReturnTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FrontLoaderUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FrontLoaderUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FrontLoaderUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.SalesPersonUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesPersonUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.SalesPersonUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        End With
    End Sub

#End Region


End Class

End Namespace
