' Drives the "Projects At Risk" list screen. Initialise checks the user's permission, creates any
' missing Fields, DataBinder, BusinessLogic, Controller and View helpers (each receives this
' Configuration), and then initialises the View. ShowScreen clears the cached filter selections
' and the grid, then calls Refresh. Refresh reloads filters when needed, decides whether the
' content panel shows, refreshes the grid tab, and sets focus and the filter panel state.
' Controller attaches control events from Fields to BusinessLogic handlers, so it has to be built
' after both. Failures in Initialise and Refresh go through SetAbortAndClose and can open the
' critical error form.
Option Explicit On
Option Infer Off

Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.AppBase
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums
Imports TELRAREL.Main.Forms
Imports TELRAREL.Main.TelerikScreenExtensions
Imports TELRAREL.Main.Screens.Project_AtRisk.GridDefinitions

Namespace Project_AtRisk.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Class Methods"
#Region "Declarations"
        ''' <summary>
        ''' Helper objects are created in Initialise only while they are Nothing, so re-initialising
        ''' the same Configuration keeps the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region "Initialisation"
        Public Sub New()
            ' Starting True means the first Refresh with valid filters shows the content without
            ' the Filter button being clicked.
            IsFilterButtonClicked = True
        End Sub

        ''' <summary>
        ''' When the filters are valid, Refresh copies this value into IsContentShowing, so it
        ''' decides whether the grid panel is shown.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Returned as Object, so the ActiveControl, GetNextControl and SelectNextControl calls
        ''' made on it are late-bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
                ' Casts the base class's _fields to this screen's Fields type, and is Nothing
                ' until Initialise creates it.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the focused control on the content panel is named "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' This cast is outside the Try, so the caller must pass this screen's own
            ' SpawnParameters type.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' Resetting the flag makes the next Refresh reload the filters and apply any spawn
            ' filter values.
            IsInitialised = False

            'DEV NOTE: Clear any existing abort and close mode before re-initialising the screen.
            ClearAbortAndClose()
            ScreenName = "Project_AtRisk.List"
            ScreenTitle = "Projects At Risk"

            ' The permission check comes before any helper is created, so a denied user returns
            ' here with nothing built.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType(SCREEN_NAME, False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", SCREEN_NAME), String.Format("You do not have permission to access to this screen"), NameOf(Initialise))
                Exit Sub
            End If

            Try
                ' Order matters: Controller's constructor reads Fields and BusinessLogic to attach
                ' handlers, so both must exist before it, and View is created last.
                If Fields Is Nothing Then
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

                Fields.Tabs.SelectDefaultTab(makeVisible:=True)
                _view.Initialise()

            Catch scre As ScreenDataException
                SetAbortAndClose(exception:=scre, message:=scre.Message, parameterText:=scre.ParameterText, userErrorMessage:=scre.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(exception:=ex)
            Finally
                ' The Finally block runs on every path, but the error form opens only when one of
                ' the Catch blocks set the abort flag, because ClearAbortAndClose reset it
                ' earlier.
                If IsAbortAndClose = True Then
                    'DEV NOTE: Critical Error - Calls the Error Form
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                ' Applies the stored permission type to the grid tab and to each of the four
                ' filter controls.
                .GridTab.ControlPermissions.ApplyPermissionType()

                .AssignedToUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .TaxAuthorityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProjectTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region "Methods"
        Public Overrides Sub ShowScreen()
            ' Refresh suspends drawing again and resumes it at the end of its successful path.
            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed while the cached filter items and the grid are reset, so
            ' handlers that check this flag don't react to the reset.
            WFSV.IsSuppressEvents = True
            FILTER_PANEL_DATA.AssignedToUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False

            Refresh()

            ' Set only after the first Refresh, so that call runs with IsInitialised False and
            ' always reloads the filters.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                'DEV NOTE: Main method for refreshing the filters and form.
                If IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse FILTER_PANEL_DATA.IsValid(Fields) = False Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content and select the default tab without showing it.
                ' On the first refresh, a spawn call with a visible filter value forces
                ' IsFilterButtonClicked to True, so the content appears at once.
                If _dataBinder.Filters_IsValid = False Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(makeVisible:=False)
                Else
                    If IsInitialised = False AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                    IsContentShowing = IsFilterButtonClicked
                End If
                SetContentPanelVisibility(IsContentShowing)

                ' Only the grid tab is handled, and the grid is queried with the current filter
                ' data only while content is showing.
                Select Case Fields.Tabs.SelectedTab
                    Case Constants.Tabs.GRID_Tab
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(FILTER_PANEL_DATA.GetAsFilterData(Fields), Nothing)
                        End If
                End Select

                ' The grid refresh can set the abort flag. Leaving here skips the focus and panel
                ' changes, but the Finally block still runs.
                If IsAbortAndClose Then
                    Exit Sub
                End If

                'DEV NOTE: Selects the top of the tab.
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on. Otherwise it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch scre As ScreenDataException
                SetAbortAndClose(exception:=scre, message:=scre.Message, parameterText:=scre.ParameterText, userErrorMessage:=scre.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(exception:=ex)
            Finally
                ' Unlike Initialise, the error form here also requires IsNotValidation to be True.
                If IsAbortAndClose = True AndAlso IsNotValidation = True Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' Depends on _view, which exists only after Initialise.
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' The guard makes these calls do nothing before Initialise has built Fields.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Focuses an explicitly set InitialControl. Otherwise focus falls back to the first
            ' control in the expanded filter panel.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Skips controls whose TabStop is False by recursing, with currentIndex counting the
        ''' calls. Starting from 0, the first call makes it 1, and after more than 50 steps (limit)
        ''' it returns Nothing instead of looping.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = CType(Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
            If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            End If
            Return nextControl
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Moves to the next tab-stop control, including nested controls, and wraps past the
            ' last one.
            Me.Screen.SelectNextControl(currentControl, isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            Dim filterPanel As System.Windows.Forms.Control = CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), System.Windows.Forms.Control)
            ' Starting from the collapse button, selects the next tab-stop control in the expanded
            ' filter panel, wrapping, so focus lands on the first filter after that button.
            filterPanel.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                ' The content panel is looked up through the main form's dock. If it isn't found,
                ' neither its visibility nor the collapse button's permission changes.
                Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If panel IsNot Nothing Then
                    panel.Visible = isVisible
                    ' The collapse button is writable while content is visible and set to
                    ' AccessDenied otherwise, so it can be used only while there is content to
                    ' show.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub
#End Region
#End Region
    End Class

    ''' <summary>
    ''' Only attaches handlers in its constructor and keeps no state of its own.
    ''' </summary>
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config
                AddHandler .Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.AssignedToUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssignedToUIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in each filter control runs the same handler as the Filter
                ' button.
                AddHandler .Fields.AssignedToUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.TaxAuthorityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxAuthorityIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TaxAuthorityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProjectTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProjectTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub
    End Class

End Namespace
