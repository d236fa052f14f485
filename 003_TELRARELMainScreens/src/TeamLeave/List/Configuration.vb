' Runs the Team Leave list screen: it checks access, builds the screen's parts once, and decides
' on each refresh whether the grid content is shown. Initialise creates Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View, each bound to this configuration, and then
' ShowScreen clears cached filter items and the grid before calling Refresh. Refresh reloads
' filters when needed, shows content only for valid filters plus a filter click or a
' visible-filter spawn value, and then refreshes the selected tab. Controller attaches every
' control event to a BusinessLogic handler, so user actions flow from Fields through
' BusinessLogic.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace TeamLeave.List

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Screen parts built once by Initialise and reused if it runs again; each holds this
    ''' configuration.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' With valid filters, Refresh shows content only while this is True, so the grid stays hidden
    ''' until a filter action or a visible-filter spawn value sets it.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' Untyped and looked up on every access: the content panel of the screen window.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

    ''' <summary>
    ''' True when the content panel's active control is named "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    ''' <summary>
    ''' Expects spawn parameters to be non-null, since Refresh reads their flags later;
    ''' IsInitialised stays False until ShowScreen finishes.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParams As ISpawnParameters)

        Me.SpawnParameters = spawnParams

        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        Me.ScreenName = "TeamLeave.List"
        Me.ScreenTitle = "Team Leave"

        ' Checked before the Try, so a denied user leaves through AccessDenied and the Finally
        ' below is never reached.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Team Leave", False) = PermissionType.AccessDenied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Team Leave"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            ' Each part is created only if absent, so a second Initialise keeps the same objects
            ' and does not attach the Controller's handlers twice.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If _customMethods Is Nothing Then
                _customMethods = New CustomMethods(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            ' Controller's constructor reads Fields and BusinessLogic from this configuration, so
            ' both must exist before it is built.
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            ' Custom methods are set up and the default tab chosen before the View is initialised.
            _customMethods.Initialise()

            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As ScreenDataException
            ' Screen data errors carry their own message, parameter text and user message into the
            ' abort; any other exception passes Nothing for these.
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TeamLeave\TeamLeave.List\Configuration.vb", "Initialise")
        Catch ex As Exception
            Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TeamLeave\TeamLeave.List\Configuration.vb", "Initialise")
        Finally
            ' Any abort recorded by either Catch is reported to the main form as a critical screen
            ' error.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies permission types to the add button, the grid tab and the nine filter controls; other
    ''' Fields controls are left as they are.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .AddTeamLeaveButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType()
            .LeaveYearFilterComboBox.ControlPermissions.ApplyPermissionType()
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .LeaveApproverUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .LeaveTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .JobTitleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .FilterFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .FilterToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            .IsNotApprovedFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        Me.Fields.Tabs.SuspendDrawing()

        ' The shared suppress flag is raised while cached filter items and the grid are cleared,
        ' and lowered again before Refresh runs.
        WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.LeaveYear_CACHEITEM = Nothing
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.LeaveApproverUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.LeaveTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.JobTitleID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so this first Refresh reloads the main filters and
        ' hides content unless a spawn call value was given.
        Refresh()

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            Me.Fields.Tabs.SuspendDrawing()

            ' Filters are reloaded on the first show, when the binder is dirty, or when the filter
            ' panel data no longer matches the fields.
            If Not Me.IsInitialised OrElse
               _dataBinder.IsDirty OrElse
               Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

            ' AndAlso binds tighter than OrElse, so content is hidden if filters are invalid, or
            ' if there is no spawn call value during the first show. Example: valid filters, no
            ' spawn value, IsInitialised False gives False OrElse (True AndAlso True), so content
            ' is hidden.
            If Not _dataBinder.Filters_IsValid() OrElse
               Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised Then

                ' VALID DATA not populated

                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)

            Else

                ' VALID DATA

                If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True
                ' Valid filters alone do not show content; IsFilterButtonClicked decides.
                Me.IsContentShowing = Me.IsFilterButtonClicked

            End If

            SetContentPanelVisibility(Me.IsContentShowing)

            ' CHECK TABS ACCESS IS VALID ON SHOW

            Dim sTab = Me.Fields.Tabs.SelectedTab
            ' Only the "Grid" tab has refresh work, and its grids load only while content is
            ' showing.
            Select Case sTab
                Case "Grid"
                    If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    ' Leaves at once if the grid refresh recorded an abort; the Finally still
                    ' runs.
                    If Me.IsAbortAndClose Then Exit Sub
            End Select

            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            ' The filter panel collapses only when content is visible and auto-collapse is on;
            ' otherwise it is expanded.
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TeamLeave\TeamLeave.List\Configuration.vb", "Refresh")
        Catch ex As Exception
            Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TeamLeave\TeamLeave.List\Configuration.vb", "Refresh")
        Finally
            ' Unlike Initialise, an abort is escalated only when IsNotValidation is also True.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Initialise must have run first, since _view is created there.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Guards against calls made before Initialise has built Fields and its Tabs.
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub

    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
            Exit Sub
        End If
        SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order from currentControl and skips controls with TabStop off
    ''' by recursing. currentIndex counts lookups against limit: from the default 0, calls 1 to 50
    ''' each look up a control, and a 51st returns Nothing, so a loop of non-tab-stop controls
    ''' cannot recurse forever.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
            Return GetNextControl(ctl, True, currentIndex, limit)
        End If
        Return ctl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Lets the content panel choose the next tab-stop control, searching nested containers and
        ' wrapping past the last one.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts after the collapse button within the expanded filter panel and selects the next
        ' tab-stop control, wrapping if needed.
        CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Me.Fields
            Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            ' If the main form's dock has no content panel, neither the visibility nor the
            ' collapse button changes.
            If panel IsNot Nothing Then
                CType(panel, Control).Visible = isVisible
                ' The collapse button is always visible while content is shown and denied while it
                ' is hidden, so the filter panel cannot be collapsed over an empty screen.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AlwaysVisible
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If
            End If
        End With
    End Sub

End Class

''' <summary>
''' Built once by Initialise; it attaches the handlers and keeps no state of its own.
''' </summary>
Public Class Controller

    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.AddTeamLeaveButton.Click, AddressOf .BusinessLogic.ADDTEAMLEAVEBUTTON_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            AddHandler .Fields.LeaveYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LeaveYearFilterComboBox_SelectedValueChanged
            ' Enter in each filter combo box and date picker runs the same handler as the filter
            ' button.
            AddHandler .Fields.LeaveYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.LeaveApproverUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LeaveApproverUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LeaveApproverUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.LeaveTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LeaveTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LeaveTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.JobTitleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobTitleIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.JobTitleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FilterFromDateFilterDatePicker_ValueChanged
            ' Date pickers also report Leave, alongside ValueChanged, to their own handlers.
            AddHandler .Fields.FilterFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.FilterFromDateFilterDatePicker_Leave
            AddHandler .Fields.FilterFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FilterToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.FilterToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.FilterToDateFilterDatePicker_Leave
            AddHandler .Fields.FilterToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The check box has a toggle handler but no Enter-key route to filtering.
            AddHandler .Fields.IsNotApprovedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotApprovedFilterCheckBox_ToggleStateChanged

        End With

    End Sub

End Class

End Namespace
