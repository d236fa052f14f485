' This code sets up and drives a client list screen. Configuration checks the user's access,
' builds the screen's collaborators, and runs the show and refresh cycle that decides whether the
' content panel and grid appear. Controller connects control events to BusinessLogic handlers, and
' State carries a single grid-data flag. Initialise must run first, because Controller's
' constructor reads Fields and BusinessLogic through the configuration. ShowScreen clears the
' filter caches and the grid, calls Refresh, and only then marks the screen initialised, so the
' first Refresh always takes its first-load branches. Errors in Initialise and Refresh go to
' SetAbortAndClose and then to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Classes
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Classes.Util

Namespace Client.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Collaborators are created in Initialise only when still Nothing, so they are kept if
        ''' Initialise runs again.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Once the filters are valid, Refresh uses this flag as the content visibility. Within
        ''' this class it is only ever set to True, in Refresh, when the spawn parameters carry a
        ''' visible filter value.
        ''' </summary>
        Property IsFilterButtonClicked As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' The content panel is looked up by id on every read. It is typed as Object, so calls made
        ''' on it, such as GetNextControl and SelectNextControl, are late bound.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

        Friend ReadOnly Property Fields As Screens.Client.List.Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control inside the content panel is named "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Resetting this makes the next Refresh treat the screen as a first load.
            Me.IsInitialised = False

            ' Clears any abort state from an earlier run, so the check in Finally reflects only
            ' this run.
            ClearAbortAndClose()

            ScreenName = "Client.List"
            ScreenTitle = "Clients"

            ' The access check runs before the Try block, so a denied user returns before any
            ' collaborator is built and no critical error is raised.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Clients Basic Info") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for Clients Basic Info Security Group", "You do not have permission to access to this screen")
                Return
            End If

            Try
                ' The null checks keep existing instances on re-initialisation, so Controller does
                ' not subscribe the same handlers a second time.
                If _fields Is Nothing Then
                    _fields = New Screens.Client.List.Fields(Me)
                End If
                If _dataBinder Is Nothing Then
                    _dataBinder = New Screens.Client.List.DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New Screens.Client.List.BusinessLogic(Me)
                End If
                ' Controller is built after Fields and BusinessLogic because its constructor
                ' subscribes BusinessLogic methods to Fields controls.
                If _controller Is Nothing Then
                    _controller = New Screens.Client.List.Controller(Me)
                End If
                If _view Is Nothing Then
                    _view = New Screens.Client.List.View(Me)
                End If

                'Select the default tab before we call view.initialise, because view.initialise will clear the grid if the grid tab is selected.  Not a perfect solution but it does work because it forces the grid to always be populated, from the grid tab, the first time the screen loads
                Me.Fields.Tabs.SelectDefaultTab()

                _view.Initialise()

            Catch e As TELRAREL.Common.Structures.ScreenDataException
                ' A ScreenDataException also supplies parameter text and a user-facing message for
                ' the abort.
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch e As Exception
                SetAbortAndClose(e)
            Finally
                ' Finally runs on success too, so the critical error is raised only when one of
                ' the handlers set the abort flag.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Each filter, button and tab listed here applies its own permission type, taken from its
        ''' ControlPermissions.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            Me.Fields.AddClientButton.ControlPermissions.ApplyPermissionType()
            Me.Fields.ExportReportButton.ControlPermissions.ApplyPermissionType()
            Me.Fields.GridTab.ControlPermissions.ApplyPermissionType()
            Me.Fields.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.AffiliationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.TaxContactUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.AdminUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.SalespersonUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Drawing is suspended here, and Refresh resumes it at the end of its normal path.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()
            ' The global suppression flag stays set while the caches and the grid are cleared.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Drops the cached filter items and the grid cache so the screen starts without
            ' earlier selections or rows.
            FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AffiliationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AdminUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.SalespersonUID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            'NOTE:  It is important to call Default.Refresh initially to show the screen correctly.  In normal circumstances the View and BusinessLogic are sufficient.  But this screen is different and we will leave this as is.  If this screen is refactored in the future, please note it may be beneficial (but need detailed testing) to Call Default.Refresh() at some point.
            Refresh()
            ' This is set only after Refresh, so that first Refresh sees IsInitialised as False.
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' On first load the main filters are always refreshed. Later they are refreshed
                ' only when the data binder is dirty or FILTER_PANEL_DATA reports the current
                ' Fields as not valid.
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse FILTER_PANEL_DATA.IsValid(Me.Fields) = False Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Example: a screen opened with no spawn call value shows no content on its first
                ' Refresh, even with valid filters, and the default tab is reselected. A screen
                ' opened with a spawn value goes to the Else branch instead.
                If _dataBinder.Filters_IsValid = False OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' A visible filter spawn value counts as a filter click, so the content shows
                    ' at once.
                    If Me.SpawnParameters.HasVisibleFilterSpawnCallValue = True Then
                        IsFilterButtonClicked = True
                    End If
                    Me.IsContentShowing = IsFilterButtonClicked
                End If


                SetContentPanelVisibility(Me.IsContentShowing)

                ' Only the Grid tab loads data, and only while content is showing. On abort, Exit
                ' Sub skips the rest of the Try, but Finally still reports the error.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Grid"
                        If Me.IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select

                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                _businessLogic.RefreshState()

                SelectInitialControl()

                ' When RENNONOR.IsRefreshMenuCount is set, the main form's menu items are
                ' refreshed after the screen state.
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and auto-collapse is
                ' enabled. Otherwise it expands, and the content flag is passed in both cases.
                If Me.IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If
                Me.Fields.Tabs.ResumeDrawing()
            Catch e As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch e As Exception
                SetAbortAndClose(e)
            Finally
                ' Unlike Initialise, the critical error is reported here only when IsNotValidation
                ' holds.
                If IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' The null guards let tab navigation be called before Initialise has created Fields.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If (Not Me.Fields Is Nothing) Then
                If (Not Me.Fields.Tabs Is Nothing) Then
                    Me.Fields.Tabs.SelectNext()
                End If
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If (Not Me.Fields Is Nothing) Then
                If (Not Me.Fields.Tabs Is Nothing) Then
                    Me.Fields.Tabs.SelectPrevious()
                End If
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Recursively skips controls without TabStop, counting the steps in currentIndex. Example
        ''' with limit 50: the first call raises the index to 1 and asks the content panel. Each
        ''' non-tab-stop result recurses with the next index, and at index 51 the call returns
        ''' Nothing, so at most 50 lookups are made. A Nothing from the panel is returned at once.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

            Dim result As Control
            currentIndex += 1
            If currentIndex > limit Then
                result = Nothing
            Else
                result = Screen.GetNextControl(currentControl, isForward)
                If Not result Is Nothing AndAlso Not result.TabStop Then
                    result = GetNextControl(result, isForward, currentIndex, limit)
                End If
            End If
            Return result

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control,
                                     ByVal isForward As Boolean)

            ' The arguments restrict the search to tab-stop controls, include nested children, and
            ' wrap around at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' The search starts from the collapse button in the expanded filter panel, so focus
            ' lands on the first tab-stop control after it, wrapping if needed.
            Me.ScreenWindow _
                .ScreenPanel _
                .FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL) _
                .SelectNextControl(
                    Me.Fields.FilterPanelCollapseButton,
                    True,
                    True,
                    True,
                    True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Me.Fields
                ' The panel is taken from the main form's screen dock rather than from
                ' ScreenWindow as the Screen property does. If no panel is found, nothing changes,
                ' including the button permission.
                Dim myPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If Not myPanel Is Nothing Then
                    myPanel.Visible = isVisible
                    ' The collapse button is usable only while content is visible, and is denied
                    ' while the content panel is hidden.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If


            End With
        End Sub


    End Class

    ''' <summary>
    ''' An immutable value holding one flag, set only through the constructor.
    ''' </summary>
    Public Structure State

        ReadOnly Property HasNoGridData As Boolean
        Sub New(HasNoGridData As Boolean)
            _HasNoGridData = HasNoGridData
        End Sub

    End Structure

    ''' <summary>
    ''' Controller's only job is event subscription, and it keeps no reference to the configuration
    ''' after construction.
    ''' </summary>
    Public Class Controller

        Sub New(config As Configuration)
            With config
                AddHandler .Fields.AddClientButton.Click, AddressOf .BusinessLogic.ADDCLIENTBUTTON_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                ' Pressing Enter in the search text box or in any filter combo box runs the same
                ' handler as the filter button.
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AffiliationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AffiliationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AffiliationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.TaxContactUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxContactUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TaxContactUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AdminUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AdminUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AdminUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SalespersonUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalespersonUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SalespersonUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The active-only checkbox reports through ToggleStateChanged rather than a
                ' value-changed event.
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
            End With

        End Sub
    End Class


End Namespace
