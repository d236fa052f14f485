' Runs a filtered list screen of client service fees. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View helpers once. ShowScreen clears cached filter and grid data
' and then calls Refresh. Refresh reloads filters when needed, decides whether the content panel
' is shown, refreshes the grid tab and sets focus and filter-panel layout. Controller connects
' control events to BusinessLogic handlers, so Fields and BusinessLogic must exist before it is
' built. State is an immutable holder for one grid flag.
Imports TELRAREL.Common
Imports RalnoRo.WinForms

Namespace ClientPrice.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Refresh only ever sets this to true, when the spawn parameters carry a visible filter value;
    ''' once filters are valid it decides whether content shows.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Looks the content panel up by id on every read; IsCancelButtonActive, GetNextControl and
    ''' SelectNextControl all go through it.
    ''' </summary>
    Friend ReadOnly Property Screen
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

    Friend ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' Compares only the name of the focused control in the content panel, so any control named
    ''' CancelButton counts.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        ' Resets the initialised flag and abort state so a reused configuration starts clean;
        ' ShowScreen sets IsInitialised back to true once its first Refresh is done.
        IsInitialised = False
        ClearAbortAndClose()

        ScreenName = "ClientPrice.List"
        ScreenTitle = "Client Service Fees"

        ' A denied user leaves here before any helper class is created.
        If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Service Fees") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for Client Service Fees Security Group")
            Exit Sub
        End If

        Try
            ' intialise or re-initialise all the classes 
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

            Fields.Tabs.SelectDefaultTab

            _view.Initialise()
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' An abort set by either catch is reported as a critical screen error.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .AddClientPriceButton.ControlPermissions.ApplyPermissionType()
            .ExportReportButton.ControlPermissions.ApplyPermissionType()

            .GridTab.ControlPermissions.ApplyPermissionType()

            .CalendarYearFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .ProjectTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .TaxContactUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()

        ' The cached filter items and the grid are cleared while the shared suppress-events flag
        ' is set, and the flag is reset before Refresh runs.
        Settings.WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.CalendarYear_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still false here, so Refresh always reloads the main filters and,
        ' without a spawn call value, hides the content.
        Refresh()

        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            ' Filters are reloaded on the first show, when the binder is dirty, or when the stored
            ' filter panel data no longer validates against Fields.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Content is hidden when filters are invalid, or on the first show without a spawn
            ' call value. For example, a first ShowScreen with no spawn value hides content even
            ' when the filters are valid.
            If Not _dataBinder.Filters_IsValid OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If

                ' Otherwise visibility follows IsFilterButtonClicked, which a visible-filter spawn
                ' value forces to true.
                IsContentShowing = IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    If IsContentShowing Then
                        ' The grid is loaded only while content shows, so a hidden screen queries
                        ' nothing.
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If

                    ' An abort raised during the grid refresh leaves at once; the Finally block
                    ' still reports it.
                    If IsAbortAndClose Then
                        Exit Sub
                    End If
            End Select

            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            ' The filter panel collapses only when content shows and the auto-collapse setting is
            ' on; otherwise it expands, with the visibility flag passed along.
            If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

            Fields.Tabs.ResumeDrawing
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Errors are reported here only when IsNotValidation holds.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        ' Delegates layout building entirely to the View created in Initialise.
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Does nothing while Fields or its Tabs are not yet created.
        If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' Falls back to the first filter control when no InitialControl has been set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Not InitialControl Is Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Recursively skips controls whose TabStop is false. Each call adds one to currentIndex, and
    ''' after limit calls it returns Nothing. With the defaults, the first call makes the index 1
    ''' and the fifty-first step returns Nothing. Steps after the first always move forward,
    ''' whatever isForward was. It also returns Nothing when the panel has no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex = currentIndex + 1
        If currentIndex > limit Then Return Nothing

        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If Not ctl Is Nothing AndAlso Not ctl.TabStop Then
            Return GetNextControl(ctl, True, currentIndex, limit)
        Else
            Return ctl
        End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, Optional isForward As Boolean = True)
        ' Moves through tab stops only, including nested controls, and wraps past the last control
        ' back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button in the expanded filter panel, so focus lands on the
        ' first tab stop after it, wrapping if needed.
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            ' If the dock has no content panel, neither visibility nor the collapse button's
            ' permission changes.
            Dim panel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

            If Not panel Is Nothing Then
                panel.Visible = isVisible

                ' The collapse button gets Read permission while content shows and AccessDenied
                ' while it is hidden, keeping it in step with the panel.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If
        End With
    End Sub
End Class

''' <summary>
''' Set only through its constructor; the property has no setter.
''' </summary>
Public Structure State
    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(ByVal HasNoGridData As Boolean)
        _HasNoGridData = HasNoGridData
    End Sub
End Structure

''' <summary>
''' Handlers are only added, never removed, so one Controller per configuration avoids duplicate
''' calls; Initialise ensures this by creating it once.
''' </summary>
Public Class Controller
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.AddClientPriceButton.Click, AddressOf .BusinessLogic.ADDCLIENTPRICEBUTTON_Click
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.CalendarYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CalendarYearFilterComboBox_SelectedValueChanged
            ' The Enter key in every filter control runs the same handler as the Filter button.
            AddHandler .Fields.CalendarYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The client selector reacts to text changes rather than a selected value and also has
            ' its own lookup button.
            AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
            AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
            AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ProjectTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.TaxContactUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxContactUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TaxContactUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With
    End Sub
End Class
End Namespace
