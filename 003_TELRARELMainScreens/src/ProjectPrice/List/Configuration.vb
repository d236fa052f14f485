' Sets up and drives the Standard Fees list screen. Initialise checks the user's permission, then
' builds the Fields, DataBinder, BusinessLogic, Controller and View components, each given this
' configuration so they share its state. ShowScreen clears the cached filter and grid items with
' events suppressed, then calls Refresh. Refresh reloads the filters when needed, decides whether
' the content panel shows, refreshes the grid tab and moves focus. IsInitialised stays False until
' the first ShowScreen finishes, so that first Refresh runs its first-time branches. Any failure
' sets the base abort flag, which the Finally blocks turn into a critical screen error.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ProjectPrice.List

Public Structure State
    Public ReadOnly Property HasNoGridData As Boolean
    Public Sub New(HasNoGridData As Boolean)
        Me.HasNoGridData = HasNoGridData
    End Sub
End Structure


Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Starts True, so once the filters are valid, Refresh shows content unless something clears
    ''' this flag.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As ProjectPrice.List.SpawnParameters


    '     ##### #     # ##### ####  ##### ####   ##    ##
    '       #   ##    #   #   #       #   #    #   #  #
    '       #   # #   #   ####   #   #   ####     #    #
    '       #   #  #  #   #  #    #  #   #  #    # ##   #
    '     ##### #   # #   #     #####   #     ####  ##### 
    Friend ReadOnly Property Screen()
        Get
            ' Looks up the content panel on each call. The result is untyped, so members used on
            ' it, such as ActiveControl, are resolved at run time.
            Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            ' True only when the focused control in the content panel is named exactly
            ' "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property



    ''' <summary>
    ''' Initialise the screen ready for use.
    ''' Create the components for this screen.
    ''' </summary>
    ''' <param name="spawnParameters"></param>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        MyBase.IsInitialised = False
        MyBase.ClearAbortAndClose()
        MyBase.ScreenName = "ProjectPrice.List"
        MyBase.ScreenTitle = "Standard Fees"

        ' The permission check runs before any component is built, so a denied user gets no
        ' fields, handlers or view.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Standard Fees", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            MyBase.AccessDenied($"User has Access Denied permission for Standard Fees Security Group", "You do not have permission to access to this screen", System.Reflection.MethodInfo.GetCurrentMethod().Name)
            Exit Sub
        End If

        Try
            ' Order matters: Controller's constructor attaches handlers to members of Fields and
            ' BusinessLogic, so both must exist first. The Is Nothing checks let a repeat
            ' Initialise reuse the existing components rather than build them again.
            If Me.Fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            fields.Tabs.SelectDefaultTab
            _view.Initialise()

        Catch ex As Structures.ScreenDataException
            MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            MyBase.SetAbortAndClose(ex)

        Finally
            If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub


    ''' <summary>
    ''' Apply initial permission
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .ExportReportButton.ControlPermissions.ApplyPermissionType()
            .GridTab.ControlPermissions.ApplyPermissionType
            .GridSaveButton.ControlPermissions.ApplyPermissionType
            .CalendarYearFilterComboBox.ControlPermissions.ApplyPermissionType
            .ProjectTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType
            .ProjectComplexityIDFilterComboBox.ControlPermissions.ApplyPermissionType
            .CurrencyIDFilterComboBox.ControlPermissions.ApplyPermissionType
        End With

    End Sub

    ''' <summary>
    ''' Display the screen data
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()
        ' Events stay suppressed while the cached items and the grid are cleared, so handlers such
        ' as the filter combo box value changes do not fire during the reset.
        WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.CalendarYear_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.CurrencyID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Grid_DATA.CalendarYear_CACHEITEM = Nothing
        Grid_DATA.ProjectTypeID_CACHEITEM = Nothing
        Grid_DATA.ProjectComplexityID_CACHEITEM = Nothing
        Grid_DATA.CurrencyID_CACHEITEM = Nothing

        Me.Fields.Grid.Clear

        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, so it reloads the main filters and
        ' honours a visible filter value in the spawn parameters. Only after that is the screen
        ' marked initialised.
        Refresh()
        MyBase.IsInitialised = True
    End Sub


    '    ####  ##### ##### ##### ##   ## 
    '   #      #       #     #   # # # #
    '    ###   ####    #     #   #  #  #
    '       #  #       #     #   #     #
    '   ####   ####    #     #   #     #
    Public Overrides Sub Refresh
        Try
            Me.Fields.Tabs.SuspendDrawing()

            ' The main filters reload on the first refresh, when the binder has unsaved changes,
            ' or when the filter panel data fails its check against the fields. Otherwise the
            ' current filter values are kept.
            If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

            ' Invalid filters hide the content and return to the default tab. With valid filters,
            ' content shows when the filter button flag is set, and on the first refresh a spawn
            ' call with a visible filter value sets that flag. Example: first refresh, valid
            ' filters, IsFilterButtonClicked False and a spawn value present, so the flag becomes
            ' True and content shows.
            If Not _dataBinder.Filters_IsValid() Then
                MyBase.IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)

            Else
                If Not MyBase.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True
                MyBase.IsContentShowing = Me.IsFilterButtonClicked
            End If

            SetContentPanelVisibility(MyBase.IsContentShowing)

            ' Only the grid tab has refresh work. The grid data reloads only while content is
            ' showing, but its control permissions refresh either way.
            Select Case Fields.Tabs.SelectedTab
                Case Fields.Tabs.TABPAGE_GRIDNAME
                    If MyBase.IsContentShowing Then _businessLogic.RefreshGrids_GridTab()
                    ' Stops here if the grid refresh set the abort flag, and the Finally block
                    ' then reports it.
                    If MyBase.IsAbortAndClose Then Exit Sub
                    _businessLogic.Grid_RefreshControlPermissions
            End Select

            MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars

            _businessLogic.RefreshState()

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' Collapses the filter panel only when content shows and the auto-collapse setting is
            ' on. Every other case expands it.
            If MyBase.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing) Else RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As Structures.ScreenDataException
            MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            MyBase.SetAbortAndClose(ex)

        Finally
            ' On an abort outside validation, the dirty flag is cleared and the grid permissions
            ' are refreshed before the critical error is raised.
            If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
                Me.DataBinder.IsDirty = False
                Me.BusinessLogic.Grid_RefreshControlPermissions()
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub


    '    #### ##### ##### ##   ##  ##   ###### #    ## ##   ##### ##### ####   ##
    '   #       #     #   # # # # #  #  #   #  #    #  #  #    #   #     #    #  #
    '    ###    #     #   #  #  # ####  #   #  #    #  #  ####   #   ####   #   ####
    '       #   #     #   #     # #  #  #   #  #    #  #  #      #   #     #   #  #
    '   ####    #   ##### #     # #  #  #   #   ####    ## #      #   ##### #### #  #
    Public Overrides Sub SelectNext
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext
    End Sub

    Public Overrides Sub SelectPrevious
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious
    End Sub

    ''' <summary>
    ''' Provides a set starting point for the screen. By default the first control on the first tab
    ''' will receive focus for the user.
    ''' </summary>
    Public Overrides Sub SelectInitialControl
        If MyBase.InitialControl IsNot Nothing Then
            MyBase.InitialControl.Focus
            MyBase.InitialControl.Select
        Else
            SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order from currentControl, recursing past controls whose
    ''' TabStop is False. currentIndex counts the calls and limit caps them: with the defaults, the
    ''' 51st call returns Nothing, so a long run of non-tab-stop controls cannot recurse without
    ''' bound. Nothing also comes back when the panel has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, True, currentIndex, limit)
        Else
            Return nextControl
        End If

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Unlike GetNextControl, this lets the framework choose the target: tab stops only,
        ' descending into child containers, and wrapping from the last control to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


    Friend Sub SelectFirstFilter()
        ' Focuses the first tab stop after the collapse button inside the expanded filter panel,
        ' wrapping if nothing follows it.
        CType(MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Keeps the collapse button's modal permission in step with the content panel: editable while
    ''' content shows, access denied while it is hidden. If there is no content panel, neither the
    ''' visibility nor the permission changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields
            Dim contentPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If contentPanel IsNot Nothing Then
                contentPanel.Visible = isVisible

                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.CanEditContent
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If
        End With
    End Sub

End Class
End Namespace
