' Configuration coordinates the Client Extension Dates list screen, a grid with a panel of
' filters. Initialise checks the Extensions permission, then creates Fields, DataBinder,
' BusinessLogic, Controller and View, each passed this Configuration so they share one screen
' state. ShowScreen clears the cached filter and grid data and then calls Refresh. Refresh reloads
' filters when needed, decides whether the content panel shows, refreshes the grid on the Grid
' tab, and collapses or expands the filter panel. Errors in Initialise and Refresh go to
' SetAbortAndClose and are then reported through MainForm.ScreenCriticalError.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.ClientExtensionType.Edit
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Namespace ClientExtensionType.List
    Partial Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Refresh copies this into IsContentShowing when the filters are valid, so the content
        ''' panel stays hidden until it is True or a visible filter spawn value sets it.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Returns the content panel found by its constant id; it is typed Object, so members
        ''' called on it are late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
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
        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property
        ''' <summary>
        ''' True only when the content panel's active control is named "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
        ''' <summary>
        ''' IsInitialised is reset so the next ShowScreen and Refresh treat the screen as newly
        ''' loaded.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()
            ScreenName = "ClientExtensionType.List"
            ScreenTitle = "Client Extension Dates"
            ' The permission check runs before any helper is created; on denial the method returns
            ' before the Try, so the Finally block is not reached.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Extensions", False) = PermissionType.Denied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Extensions"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If
            Try
                ' The Is Nothing checks let Initialise run again without rebuilding helpers, so
                ' the Controller's AddHandler calls run only once. Order matters: Controller reads
                ' Fields and BusinessLogic, so both must exist before it is built.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                Me.Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Runs on success and on both catch paths, so any abort flagged during setup is
                ' reported once here.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub
        ''' <summary>
        ''' Applies the permission type of each listed control; controls not listed, such as
        ''' GridCancelButton and the filter panel buttons, are left alone here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .TaxYearFilterComboBox.ControlPermissions.ApplyPermissionType()
                .TaxAuthorityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ExtensionTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .TaxContactUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AdminUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ExtensionStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()
            ' Event suppression covers only the cache resets and the grid clear, and is turned off
            ' again before Refresh so Refresh runs with events enabled.
            Settings.WFSV.IsSuppressEvents = True
            ' Clearing every filter cache item and the grid cache means no data from an earlier
            ' showing carries over.
            FILTER_PANEL_DATA.TaxYear_CACHEITEM = Nothing
            FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AdminUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ExtensionStatusID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            Settings.WFSV.IsSuppressEvents = False
            Refresh()
            ' IsInitialised becomes True only after the first Refresh, so that Refresh still sees
            ' the screen as uninitialised.
            IsInitialised = True
        End Sub
        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' On the first showing RefreshMainFilters always runs. Later it runs only when the
                ' binder is dirty or the filter panel data fails IsValid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()
                ' Example: opened from a menu without a spawn call value, the first Refresh hides
                ' the content and selects the default tab even when the filters are valid. With a
                ' spawn call value and valid filters, it takes the Else branch.
                If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    IsContentShowing = False 'before IsContentShowing call IsFiltersValid()
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' A visible filter spawn value counts as a filter click, so the content shows
                    ' straight away.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                    IsContentShowing = IsFilterButtonClicked
                End If
                ' Also sets the collapse button's permission to match, as
                ' SetContentPanelVisibility shows.
                Me.SetContentPanelVisibility(IsContentShowing)
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        ' The grid is loaded only while content is showing. The abort check
                        ' follows because that load can flag an abort, and Exit Sub still runs the
                        ' Finally block.
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub
                        _businessLogic.Grid_RefreshControlPermissions()
                End Select
                With ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL)
                    .ResetScrollbars()
                End With
                _businessLogic.RefreshState()
                Me.SelectInitialControl()
                If Helpers.RENNONOR.IsRefreshMenuCount Then Main.MainForm.RefreshMenuItems()
                ' The filter panel is collapsed only when content is showing and auto-collapse is
                ' on. In every other case it is expanded, with IsContentShowing passed along.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As System.Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' On an abort outside validation, IsDirty is cleared so the next Refresh does not
                ' rerun RefreshMainFilters for that reason, and grid permissions are refreshed
                ' before the critical error is raised.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Grid_RefreshControlPermissions()
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Delegates to the View built in Initialise, so it must not be called before Initialise.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            GetScreenView = _view.CreateScreen()
        End Function
        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' These guards make tab navigation do nothing while Fields or its Tabs are not yet built.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Not (Fields Is Nothing) AndAlso Not (Fields.Tabs Is Nothing) Then
                Fields.Tabs.SelectNext()
            End If
        End Sub
        Public Overrides Sub SelectPrevious()
            If Not (Fields Is Nothing) AndAlso Not (Fields.Tabs Is Nothing) Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub
        ''' <summary>
        ''' An explicit InitialControl takes priority; otherwise focus falls to the first filter.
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
        ''' Walks the content panel's tab order, recursing past controls whose TabStop is False.
        ''' currentIndex counts calls; past limit it returns Nothing. Example: with the default
        ''' limit of 50, the 51st call stops the walk even if tab stops remain. A Nothing from
        ''' Screen.GetNextControl is returned as is.
        ''' </summary>
        Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            Dim ctl_Parent As System.Windows.Forms.Control
            currentIndex += 1
            If currentIndex > limit Then
                GetNextControl = Nothing
            Else
                ctl_Parent = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If Not ctl_Parent Is Nothing AndAlso Not ctl_Parent.TabStop Then
                    GetNextControl = Me.GetNextControl(ctl_Parent, True, currentIndex, limit)
                Else
                    GetNextControl = ctl_Parent
                End If
            End If
        End Function
        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
            ' Moves focus among tab-stop controls only, including nested ones, wrapping at the end
            ' of the content panel.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstFilter()
            ' Starting just after the collapse button in the expanded filter panel, the next
            ' tab-stop control, searching nested controls and wrapping, gets focus.
            With ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
                .SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
            End With
        End Sub
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                ' The panel is looked up through MainForm.ScreenDock. If it is not found, neither
                ' its visibility nor the collapse button's permission changes.
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If Not contentPanel Is Nothing Then
                    contentPanel.Visible = isVisible
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
                    Else
                        ' While content is hidden, the collapse button is denied, so the filter
                        ' panel cannot be collapsed over an empty screen.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                    End If
                End If
            End With
        End Sub
    End Class
    ''' <summary>
    ''' Immutable holder: HasNoGridData is set only through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoGridData() As Boolean
            Get
                Return _HasNoGridData
            End Get
        End Property
        Private _HasNoGridData As Boolean
        Public Sub New(HasNoGridData As Boolean)
            _HasNoGridData = HasNoGridData
        End Sub

    End Structure

    ''' <summary>
    ''' Only its constructor does work: it wires Fields events to BusinessLogic handlers and is
    ''' never used afterwards. The Enter key in the client selector or any filter combo box goes to
    ''' FilterButton_Click, the same handler as the Filter button.
    ''' </summary>
    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Clicking the client selector's button and changing its text have separate
                ' handlers; pressing Enter in it runs the filter.
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.TaxYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxYearFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TaxYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.TaxAuthorityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxAuthorityIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TaxAuthorityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ExtensionTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExtensionTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ExtensionTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.TaxContactUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxContactUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TaxContactUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AdminUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AdminUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AdminUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ExtensionStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExtensionStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ExtensionStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub
    End Class
End Namespace
