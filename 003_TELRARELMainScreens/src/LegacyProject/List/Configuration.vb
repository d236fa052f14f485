' Configures and runs the Legacy Projects list screen. Initialise checks the user's permission,
' then creates the Fields, DataBinder, BusinessLogic, Controller and View helpers around this
' instance and initialises the view. ShowScreen clears every cached filter value and the grid,
' then calls Refresh, which uses filter validity, spawn parameters and IsFilterButtonClicked to
' decide whether the content panel is shown and the grid reloaded. The IsInitialised flag links
' these steps: Initialise clears it, Refresh treats false as a first load, and ShowScreen sets it
' only after its own Refresh. Errors in both paths go through SetAbortAndClose and can end in
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace LegacyProject.List
    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each helper is built once, in Initialise, and receives this instance, so they all share
        ''' one screen state.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property IsFilterButtonClicked As Boolean 'This property determines whether force click of filter button due to spawn call was done by the user himself and not triggered by 'ShowScreen()' or throught 'Refresh()'
        Public Property SpawnParameters As SpawnParameters

        Public Sub New()

            IsFilterButtonClicked = False

        End Sub

#Region " Properties "

        ''' <summary>
        ''' Declared without a type, so it is Object and member calls on it, such as GetNextControl,
        ''' are resolved at run time against the content panel.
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region


#Region " BaseScreen Overloads "

        ''' <summary>
        ''' Reruns on each initialisation. The helpers are created only while null, so a second call
        ''' reuses the existing objects and only re-selects the default tab and re-initialises the
        ''' view.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' Cleared so that the next Refresh takes its first-load branches until ShowScreen sets
            ' the flag again.
            IsInitialised = False
            ClearAbortAndClose()

            ' Set screen attributes
            ScreenName = "LegacyProject.List"
            ScreenTitle = "Legacy Projects"


            'Check Permissions
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Legacy Projects", False) = PermissionType.AccessDenied Then
                ' Returns before any helper is created, so on a first call Fields, DataBinder and
                ' the view stay null.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Legacy Projects"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                'Initialise Screen Independent objects
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)


                'Show Tabs
                Fields.Tabs.SelectDefaultTab(True)

                'Initialise Screen Specific objects 
                _view.Initialise()

            Catch pSex As Structures.ScreenDataException
                SetAbortAndClose(pSex, pSex.Message, pSex.ParameterText, pSex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' Runs after either catch, so every abort during initialisation is reported as a
                ' critical screen error.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies the stored permission type to the export button, the grid tab and each filter
        ''' control, one by one.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

                'FilterTab
                .FileHolderUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .FilterTaxYearFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProjectTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .OfficeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .TaxContactUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AdminUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProjectComplexityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .LegacyProjectStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .TeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .IsConvertibleFilterCheckBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Events stay suppressed while the caches and grid are cleared, so the controls raise no
        ''' change handlers against half-reset data.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()
            WFSV.IsSuppressEvents = True

            ' Nulling every filter cache item forces Refresh to rebuild the filters from scratch.
            FILTER_PANEL_DATA.FileHolderUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OfficeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AdminUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.LegacyProjectStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False
            ' At this point IsInitialised is still false, so Refresh does a deep filter refresh.
            ' Without a spawn call value it also hides the content.
            Refresh()
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                'This keeps the tabs hides during refresh
                Fields.Tabs.SuspendDrawing()

                ' A deep refresh happens on first load, when the binder has unsaved changes, or
                ' when the stored filter values no longer match the controls.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then 'this block does a deep refresh of filters
                    _dataBinder.RefreshMainFilters()
                End If

                ' Content is hidden if the filters are invalid, or on a first load with no spawn
                ' value. Example: a plain first open with valid filters still hides the grid until
                ' the filter button is pressed.
                If Not _dataBinder.Filters_IsValid OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    IsContentShowing = False 'The best is to set the IsContentShowing first here
                    Fields.Tabs.SelectDefaultTab(shouldSelect:=False)
                Else
                    ' A visible-filter spawn value forces the flag to true, so the content is
                    ' shown right away even on first load.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        'If InitialSpawnState is VisibleFilter or later some unknown spawn state, we force the user to click filterbutton no matter what is the value for IsContentShowing
                        IsFilterButtonClicked = True
                    End If
                    IsContentShowing = IsFilterButtonClicked 'Setting this value IsContentShowing if not here may result in wrong value for 'IsContentShowing'
                End If

                SetContentPanelVisibility(IsContentShowing)

                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        ' The grid is loaded only when its tab is selected and content is visible.
                        ' An abort raised by the load stops the rest of the refresh.
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub 'if abort then exit

                End Select

                'If 'btnFilterOn_Click' is pressed then FilterPanel is in Expand state (Does not matter if Mid Screen Filters are dirty or clean)
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' Runs after the grid load, so control states can reflect the data just loaded.
                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content is visible and the user setting
                ' asks for it. Otherwise it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch pSex As Structures.ScreenDataException
                SetAbortAndClose(pSex, pSex.Message, pSex.ParameterText, pSex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' Aborts that come from validation are not escalated to a critical error.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Needs _view, which Initialise creates.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()

        End Function

        ''' <summary>
        ''' Key handling is left entirely to the business logic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)

        End Sub

#End Region


#Region " Business Logic "

        Public Overrides Sub SelectNext()

            ' The null checks let tab navigation be called before Initialise has built Fields.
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

            ' With no preset initial control, focus falls back to the first filter.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If


        End Sub

        ''' <summary>
        ''' Skips controls without TabStop by recursing from each skipped control. currentIndex
        ''' counts the steps. With the default limit of 50, the call that raises it to 51 returns
        ''' Nothing, so Screen.GetNextControl runs at most 50 times.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean,
                                       Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

            currentIndex += 1 'increment by one
            If currentIndex > limit Then 'just to avoid infinite loop
                Return Nothing 'return nothing in case no next control found till the limit
            End If

            Dim next_Ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            ' A null result ends the search and is returned as it is.
            If (next_Ctl IsNot Nothing) AndAlso (Not next_Ctl.TabStop) Then '=> means this is some stupid control
                Return GetNextControl(currentControl:=next_Ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return next_Ctl
            End If

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' Unlike GetNextControl, this searches nested containers, stops only at tab stops and
            ' wraps past the last control.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstFilter()
            Dim expandFilterPanel As LayoutPanel = ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
            ' Starts from the collapse button and moves forward, so focus lands on the first
            ' tab-stop control after it inside the expanded filter panel.
            expandFilterPanel.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)  'This effectively sets the focus to first available control in expanded Filter Panel .. :)
        End Sub

        ''' <summary>
        ''' The panel is looked up in the main form's dock. If it is not found, neither its
        ''' visibility nor the collapse button's permission changes.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel IsNot Nothing Then
                    contentPanel.Visible = isVisible
                    'If filterButton is clicked, FilterPanel collapse button will be made available
                    If isVisible Then
                        ' The collapse button is usable only while content is visible. A hidden
                        ' content panel denies it, so the filter panel cannot be collapsed over an
                        ' empty screen.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Immutable holder for one flag. The constructor sets the auto-property's backing field, and a
    ''' default State reports False.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoGridData As Boolean
        Public Sub New(HasNoGridData As Boolean)
            _HasNoGridData = HasNoGridData
        End Sub
    End Structure

End Namespace
