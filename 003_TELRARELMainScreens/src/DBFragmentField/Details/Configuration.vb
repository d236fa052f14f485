' Drives one details screen. Initialise checks the permission and then creates the helper objects,
' giving each one this instance so they all share its flags and data. ShowScreen clears the cached
' filter and grid data and empties the grids, then calls Refresh, and marks the screen initialised
' only after that first pass. Refresh reloads the main filters when needed, decides whether
' content is shown, and refreshes the grids and permissions of the selected tab only. Exceptions
' in either path become an abort-and-close state, which the Finally blocks pass to the main form.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Extensions
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Panels

Namespace DBFragmentField.Details
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "PROPERTIES"

        ''' <summary>
        ''' Created lazily in Initialise. Each one receives this instance, so they reach one another
        ''' through the shortcut properties below and not through direct references.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ' PUBLIC - BOOLEANS
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Cleared by Initialise and set after the DBFragmentField tab has refreshed once. While it
        ''' is False, Refresh reloads that tab's filters even if their cached data is still valid.
        ''' </summary>
        Public Property DBFragmentFieldTab_IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True. Refresh copies it into IsContentShowing when the filters are valid, so
        ''' content shows unless other code sets this to False.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True

        ' PUBLIC - SPAWNPARAMETERS
        Public Property SpawnParameters As SpawnParameters

        ' INTERNAL - CUSTOM METHOD RESULT
        Friend Property CustomMethodResult As ICustomMethodResult

        ' SHORTCUT PROPERTIES
        Friend ReadOnly Property Screen
            Get
                ' Looked up on every access instead of being cached, so it always returns the
                ' content panel currently held by the screen window.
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

                ' The test is by control name, so renaming the cancel button changes this result.
                If Screen.ActiveControl.Name = "CancelButton" Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region "BUSINESS METHODS"

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            ' Both flags are reset so that the next ShowScreen and Refresh treat the main filters
            ' and the DBFragmentField tab as not yet loaded.
            IsInitialised = False
            DBFragmentFieldTab_IsInitialised = False

            ' Clears any abort state left from an earlier run, so the Finally below does not
            ' report an old failure.
            ClearAbortAndClose()

            ScreenName = "DBFragmentField.Details"
            ScreenTitle = "CCH Export / Import Info"

            ' The permission is checked before any helper object is created. On AccessDenied the
            ' method exits before the Try block, so its Finally does not run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("CCH Export Import Info") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {ScreenName} Security Group", "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                ' Each helper is created only when it is missing, so calling Initialise again
                ' reuses the existing objects while still resetting the flags above.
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

                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' custom methods MUST be initialised FIRST
                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab()
                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException also carries parameter text and a message for the user,
                ' and both are passed on. Any other exception uses the single-argument overload.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' Runs on success and on failure. The main form is told of a critical error only
                ' when the abort state has been set.
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies the permission type to the four tabs, the three save buttons and the two filter
        ''' combo boxes. Refresh also refreshes the permissions of the selected tab each time.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .FragmentTab.ControlPermissions.ApplyPermissionType()
                .DBFragmentFieldTab.ControlPermissions.ApplyPermissionType()
                .DBFragmentFieldSaveButton.ControlPermissions.ApplyPermissionType()
                .CCHTaxReturnWorksheetSectionTab.ControlPermissions.ApplyPermissionType()
                .CCHTaxReturnWorksheetSectionSaveButton.ControlPermissions.ApplyPermissionType()
                .CCHTaxReturnFieldTab.ControlPermissions.ApplyPermissionType()
                .CCHTaxReturnFieldSaveButton.ControlPermissions.ApplyPermissionType()
                .FragmentIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DBFragmentField_ScreenControlIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With


        End Sub

        Public Overrides Sub ShowScreen()
            ' Drawing stays suspended into Refresh, which calls ResumeDrawing at the end of its
            ' Try block.
            Fields.Tabs.SuspendDrawing()
            ' Set around the resets below and cleared before Refresh, so Refresh runs with this
            ' flag back to False.
            WFSV.IsSuppressEvents = True

            ' reset filters and tabs collections
            FILTER_PANEL_DATA.FragmentID_CACHEITEM = Nothing
            TAB_DBFRAGMENTFIELD_FILTER_DATA.ScreenControlID_CACHEITEM = Nothing
            Fields.DBFragmentField_ScreenControlIDFilterComboBox.SelectedValue = Nothing

            FragmentGrid_DATA.CacheItem = Nothing
            Fields.FragmentGrid.Clear()

            DBFragmentFieldGrid_DATA.CacheItem = Nothing
            Fields.DBFragmentFieldGrid.Clear()

            CCHTaxReturnWorksheetSectionGrid_DATA.CacheItem = Nothing
            ' The dependent grids also keep cached keys taken from parent selections. These are
            ' cleared together with the grid data.
            CCHTaxReturnWorksheetSectionGrid_DATA.FragmentID_CACHEITEM = Nothing
            Fields.CCHTaxReturnWorksheetSectionGrid.Clear()

            CCHTaxReturnFieldGrid_DATA.CacheItem = Nothing
            CCHTaxReturnFieldGrid_DATA.FragmentID_CACHEITEM = Nothing
            CCHTaxReturnFieldGrid_DATA.TaxReturnWorksheetSectionID_CACHEITEM = Nothing
            Fields.CCHTaxReturnFieldGrid.Clear()

            WFSV.IsSuppressEvents = False
            Refresh()

            ' Set only after the first Refresh. That pass therefore sees IsInitialised as False,
            ' reloads the main filters and checks the spawn-parameter filter overrides.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()

            Try
                Fields.Tabs.SuspendDrawing()

                ' DATA - FILTERS
                If Not IsInitialised OrElse
                    _dataBinder.IsDirty OrElse
                    Not FILTER_PANEL_DATA.IsValid(Fields) Then

                    ' Reloads when the screen is new, the binder is dirty, or the cached
                    ' filter-panel data is not valid for Fields. For example, a second Refresh
                    ' with a clean binder and a valid cache keeps the current filters.
                    _dataBinder.RefreshMainFilters()
                End If

                ' if invalid filter data then don't show content
                If Not _dataBinder.Filters_IsValid() Then
                    ' Invalid filters always hide the content, whatever IsFilterButtonClicked
                    ' holds, and the first tab is selected without resetting the tab index.
                    IsContentShowing = False

                    ' select default FIRST tab
                    Fields.Tabs.SelectDefaultTab(resetTabIndex:=False)
                Else

                    ' if NOT initialised and there is at least 1 filter override THEN show the content
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue() Then
                        ' On the first pass, a spawn call that supplied a visible filter value
                        ' forces content to show, so the screen opens straight onto its grids.
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' UI - SHOW CONTENT
                Select Case Fields.Tabs.SelectedTab

                    ' MAIN TAB's               
                    Case "Fragment"

                        ' Each tab case reloads grids only while content is showing. If that
                        ' reload set the abort state, the method stops and skips permissions,
                        ' ResumeDrawing and the filter-panel handling, and the Finally reports the
                        ' error.
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_FragmentTab()
                        End If

                        If IsAbortAndClose Then
                            Exit Sub
                        End If

                    ' TAB1
                    Case "DBFragmentField"

                        ' A public flag that is True only while this tab's filters are being
                        ' reloaded.
                        IsScreenTabFilterRefreshInProgress = True

                        If Not DBFragmentFieldTab_IsInitialised OrElse
                            Not TAB_DBFRAGMENTFIELD_FILTER_DATA.IsValid(Fields) Then

                            _dataBinder.RefreshTabFilters_DBFragmentFieldTab()
                        End If

                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_DBFragmentFieldTab()
                        End If

                        If IsAbortAndClose Then
                            Exit Sub
                        End If

                        _businessLogic.DBFragmentField_RefreshControlPermissions()

                        ' Set after the first full pass through this tab. Later visits reload its
                        ' filters only when the cached tab filter data is invalid.
                        DBFragmentFieldTab_IsInitialised = True

                    ' TAB2
                    Case "CCHTaxReturnWorksheetSection"

                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_CCHTaxReturnWorksheetSectionTab()
                        End If

                        If IsAbortAndClose Then
                            Exit Sub
                        End If

                        _businessLogic.CCHTaxReturnWorksheetSection_RefreshControlPermissions()

                    ' TAB3
                    Case "CCHTaxReturnField"

                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_CCHTaxReturnFieldTab()
                        End If

                        If IsAbortAndClose Then
                            Exit Sub
                        End If

                        _businessLogic.CCHTaxReturnField_RefreshControlPermissions()
                End Select

                ' Reached only when the selected tab's case finishes without an abort.
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                SelectInitialControl()

                ' When RENNONOR.IsRefreshMenuCount is set, every Refresh also refreshes the main
                ' form's menu items.
                If RENNONOR.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and auto-collapse is on.
                ' Otherwise it expands, which always happens while content is hidden.
                If IsContentShowing AndAlso
                    WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException

                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)


            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' Unlike Initialise, the error is reported only when IsNotValidation also holds.
                ' An abort raised while it is False does not reach ScreenCriticalError here.
                If IsAbortAndClose AndAlso
                    IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)

                End If

            End Try
        End Sub

        ''' <summary>
        ''' Relies on the View that Initialise created, so Initialise must run first.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' The guards let this be called before Initialise has created Fields or its tabs.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso
               Fields.Tabs IsNot Nothing Then

                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso
               Fields.Tabs IsNot Nothing Then

                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Focuses InitialControl when one is set. Otherwise focus falls back to the first control
        ''' of the expanded filter panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then

                InitialControl.Focus()
                InitialControl.Select()

            Else
                SelectFirstFilter()
            End If

        End Sub

#End Region

#Region "INTERNAL METHODS"

        ''' <summary>
        ''' Walks the content panel's tab order and recurses past controls whose TabStop is False.
        ''' currentIndex counts the steps and limit caps them: with the defaults, the first call
        ''' makes the index 1, and a call that reaches index 51 returns Nothing instead of recursing
        ''' further. It also returns Nothing when there is no next control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextControl IsNot Nothing AndAlso
               Not nextControl.TabStop Then

                Return GetNextControl(nextControl, isForward:=True, currentIndex, limit)
            End If

            Return nextControl
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this lets WinForms do the skipping: it takes tab stops only,
            ' includes nested children and wraps past the last control.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()

            ' Starts just after the collapse button and wraps, so focus lands on the first
            ' tab-stop control after it in the expanded filter panel.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                ' The content panel is found through the main form's screen dock. If it is not
                ' found, neither its visibility nor the collapse button's permission changes.
                Dim layoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If layoutPanel IsNot Nothing Then
                    layoutPanel.Visible = isVisible

                    ' The collapse button gets full access only while content is visible and is
                    ' denied while content is hidden. This matches Refresh, which expands the
                    ' filter panel in that case.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If

                End If
            End With

        End Sub

#End Region

    End Class

End Namespace
