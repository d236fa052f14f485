' Hosts the Blackout Dates list screen. It checks the user's User Data Admin permission, builds
' the screen's Fields, DataBinder, BusinessLogic, Controller and View once, and then drives
' loading and redisplay. ShowScreen drops the cached filter and grid data and calls Refresh.
' Refresh reloads the leave-year filter when needed, shows or hides the content panel, refreshes
' the grid on the Grid tab, and sets focus and the filter panel's collapsed state. Failures are
' recorded with SetAbortAndClose and reported through MainForm.ScreenCriticalError. The other
' parts reach each other's state through this class's properties.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.DateTimePicker
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.MaskedTextBoxes
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.Buttons
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.ExceptionHandling
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base.App

Imports RalnoRo.WinForms.Interfaces
Imports System.Text.RegularExpressions


Namespace TeamLeaveBlackout.List
    Public Class Configuration
        Inherits Global.RalnoRo.WinForms.Base.Configuration

#Region "Variables"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Starts True, so once the filters are valid the content panel is shown without the Filter
        ''' button being pressed; Refresh copies this value into IsContentShowing.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True

#End Region

#Region "Properties"
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Looks up the content panel on every call. It is typed Object, so members used on it,
        ''' such as ActiveControl and GetNextControl, are bound at run time.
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
                Return _fields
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
#End Region

#Region "Initialise"
        Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            ' Cleared first so that the first Refresh after ShowScreen treats the screen as new,
            ' reloading the filters and applying spawn parameters.
            IsInitialised = False

            ClearAbortAndClose()

            ScreenName = "TeamLeaveBlackout.List"
            ScreenTitle = "Blackout Dates"

            ' Checked before any part is built; a denied user gets the access-denied message, and
            ' the method returns with nothing created.
            If (WFSV.CurrentUser.SecurityContext.GetPermissionType("User Data Admin", False) = PermissionType.AccessDenied) Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "User Data Admin"), "You do not have permission to access to this screen")
                Exit Sub
            End If


            Try

                ' Each part is created only if it is missing, so repeated Initialise calls reuse
                ' the same objects.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If
                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If
                ' Controller comes after Fields and BusinessLogic because its constructor attaches
                ' handlers to controls in Fields and to methods of BusinessLogic, so both must
                ' already exist.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If
                If _view Is Nothing Then
                    _view = New View(Me)
                End If


                Me.Fields.Tabs.SelectDefaultTab(True)


                _view.Initialise()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' Reached on both success and failure; only a recorded abort is escalated to the
                ' main form.
                If IsAbortAndClose = True Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub
#End Region

#Region "ApplyInitialPermissions"
        Overrides Sub ApplyInitialPermissions()
            With Fields
                .AddTeamLeaveBlackoutButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

                .FilterLeaveYearFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
#End Region

#Region "ShowScreen"
        Overrides Sub ShowScreen()
            With Fields
                .Tabs.SuspendDrawing()

                WFSV.IsSuppressEvents = True

                ' Events are suppressed while the cached filter list and grid data are dropped and
                ' the grid is emptied, so change handlers don't run against the cleared state.
                FILTER_PANEL_DATA.FilterLeaveYear_CACHEITEM = Nothing

                Grid_DATA.CacheItem = Nothing
                .Grid.Clear()

                WFSV.IsSuppressEvents = False

                Refresh()

                ' Set only after the first Refresh, so that Refresh ran with IsInitialised False
                ' and loaded the filters.
                IsInitialised = True
            End With
        End Sub
#End Region

#Region "Refresh"
        Overrides Sub Refresh()
            Try
                With Fields
                    .Tabs.SuspendDrawing()

                    ' Filters are reloaded on the first pass, when the binder is marked dirty, or
                    ' when the cached filter data no longer validates against the fields.
                    If (IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse FILTER_PANEL_DATA.IsValid(Fields) = False) Then
                        _dataBinder.RefreshMainFilters()
                    End If

                    ' Filters_IsValid returns True, so the visibility of the content panel follows
                    ' IsFilterButtonClicked.
                    If (_dataBinder.Filters_IsValid = False) Then
                        IsContentShowing = False
                        .Tabs.SelectDefaultTab(False)
                    Else
                        ' On the first pass, a spawn call carrying a visible filter value forces
                        ' the content to show.
                        If IsInitialised = False AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue = True Then
                            IsFilterButtonClicked = True
                        End If
                        IsContentShowing = IsFilterButtonClicked

                    End If

                    SetContentPanelVisibility(IsContentShowing)

                    ' Only the Grid tab has refresh logic, and the grid is loaded only while
                    ' content is showing.
                    Select Case .Tabs.SelectedTab
                        Case "Grid"
                            If IsContentShowing Then
                                _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                            End If

                            ' Exit Sub inside the Try still runs the Finally block, so an abort
                            ' raised while loading the grid is still reported.
                            If IsAbortAndClose Then Exit Sub

                    End Select


                    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                    SelectInitialControl()

                    If RENNONOR.IsRefreshMenuCount Then
                        MainForm.RefreshMenuItems()
                    End If

                    ' The filter panel collapses only when content is shown and the auto-collapse
                    ' setting is on; otherwise it is expanded.
                    If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                        App.MainForm.CollapseFilterPanel(IsContentShowing)
                    Else
                        App.MainForm.ExpandFilterPanel(IsContentShowing)
                    End If

                    .Tabs.ResumeDrawing()
                End With


            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                ' Keeps the first recorded error when a called method, such as the grid refresh,
                ' has already set the abort state.
                If IsAbortAndClose = False Then
                    SetAbortAndClose(ex)
                End If

            Finally
                ' Escalates only when IsNotValidation is also set.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region

#Region "GetScreenView"
        Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function
#End Region

#Region "KeyDown"
        Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
#End Region

#Region "SelectNext"
        Overrides Sub SelectNext()
            If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
                Fields.Tabs.SelectNext()
            End If
        End Sub
#End Region

#Region "SelectPrevious"
        Overrides Sub SelectPrevious()
            If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub
#End Region

#Region "SelectInitialControl"
        Overrides Sub SelectInitialControl()
            ' Falls back to the first filter control when no initial control has been set.
            If (InitialControl IsNot Nothing) Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub
#End Region

#Region "GetNextControl"
        ''' <summary>
        ''' This GetNextControl function enhances the standard logic by skipping any controls
        ''' for which TabStop is False... which is perfect since no other functions need to
        ''' worry about looping through all the next controls until they find one to set focus
        ''' to.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            ' Each recursive step counts one skipped control. With the default limit of 50, the
            ' search gives up and returns Nothing after 50 steps; it also returns Nothing when the
            ' panel reports no further control.
            currentIndex += 1
            If (currentIndex > limit) Then
                Return Nothing
            Else
                Dim cControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If (cControl IsNot Nothing AndAlso cControl.TabStop = False) Then
                    Return GetNextControl(cControl, isForward, currentIndex, limit)
                Else
                    Return cControl
                End If
            End If
        End Function
#End Region

#Region "SelectNextControl"
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Moves to tab-stop controls only, including nested ones, and wraps from the last
            ' control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
#End Region

#Region "SelectFirstFilter"
        Friend Sub SelectFirstFilter()
            ' Starts from the collapse button in the expanded filter panel and moves forward to
            ' the next tab-stop control, so focus lands on the first filter control after that
            ' button.
            DirectCast(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub
#End Region

#Region "SetContentPanelVisibility"
        ''' <summary>
        ''' Also ties the collapse button's permission to the content: the button is denied while
        ''' content is hidden, so the filter panel can't be collapsed over an empty screen. If the
        ''' content layout panel isn't found, nothing changes.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim lPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If lPanel IsNot Nothing Then
                    lPanel.Visible = isVisible
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWriteDelete
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub
#End Region


    End Class

End Namespace
