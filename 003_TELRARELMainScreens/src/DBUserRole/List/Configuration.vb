' Sets up and drives the user rights role list screen for the host framework. Initialise checks
' the Admin permission, then builds Fields, DataBinder, BusinessLogic, Controller and View in that
' order, each given this object. Controller needs the earlier parts because it attaches Fields
' events to BusinessLogic. ShowScreen clears the cached data and the grid, then calls Refresh,
' which loads the selected tab through BusinessLogic and updates permissions. Failures set the
' abort-and-close state, which sends the screen to MainForm's critical-error handling.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings


Namespace DBUserRole.List
    ''' <summary>
    ''' Builds the user rights role list screen and owns the shared BusinessLogic, DataBinder, Controller and
    ''' View.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

        Private _view As View

        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Private _SpawnParameters As SpawnParameters

#End Region

#Region "Properties"

        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property


        'Active area of screen - should be panel.
        Friend ReadOnly Property Screen
            Get
                ' Finds the content panel inside the screen window; the focus and tab-order
                ' helpers below work within it.
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

        ''' <summary>
        ''' Shadows the base member so callers get this screen's Fields type. It returns the base
        ''' _fields value, which stays Nothing until Initialise builds it.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' Compares against the Name given to the grid's Cancel button in Fields.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "Methods"

        Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' A Nothing argument stays Nothing; an argument of another type fails the cast here,
            ' before the Try block.
            Me.SpawnParameters = CType(parameters, SpawnParameters)

            ' The screen stays uninitialised until ShowScreen finishes, which makes the first
            ' Refresh reload the grid.
            IsInitialised = False

            ClearAbortAndClose()

            ScreenName = "DBUserRole.List"
            ScreenTitle = "User Rights Roles"

            ' A DENYACCESS on the Admin group stops here, before any part is built.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType(
                "Admin", False) = RalnoRo.WinForms.Security.PermissionType.DENYACCESS Then

                Dim msg As String = String.Format("User has Access Denied permission for {0} Security Group", "Admin")

                AccessDenied(msg, "You do not have permission to access to this screen")

                Return

            End If

            Try

                ' Each part is built only once, so a repeated Initialise reuses them and
                ' Controller does not attach its handlers a second time.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                'tabs
                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch eex As Structures.ScreenDataException
                SetAbortAndClose(eex, eex.Message, eex.ParameterText, eex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' The critical-error screen appears here regardless of IsNotValidation, unlike in
                ' Refresh.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            Fields.GridTab.ControlPermissions.ApplyPermissionType()
            Fields.GridCancelButton.ControlPermissions.ApplyPermissionType()
            Fields.GridSaveButton.ControlPermissions.ApplyPermissionType()

        End Sub

        Public Overrides Sub ShowScreen()

            'tabs
            Fields.Tabs.SuspendDrawing()
            'grids
            WFSV.IsSuppressEvents = True

            ' The cache and the grid are cleared while WFSV.IsSuppressEvents is set. The flag is
            ' cleared again before Refresh, so the reload runs with events active.
            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()

            ' This is set only after the first Refresh, so that Refresh always reloads the grid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()

                IsContentShowing = True

                Select Case Fields.Tabs.SelectedTab
                    Case TAB_GRID
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)


                        ' A failed grid load has already handled its own abort, so permissions are
                        ' left as they were.
                        If IsAbortAndClose Then Return
                        _businessLogic.Grid_RefreshControlPermissions()

                End Select

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then

                    MainForm.RefreshMenuItems()

                End If

                Fields.Tabs.ResumeDrawing()
            Catch eex As Structures.ScreenDataException
                SetAbortAndClose(eex, eex.Message, eex.ParameterText, eex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    ' A failure that IsNotValidation marks as a validation error sets the abort
                    ' state but does not raise the critical-error screen.
                    If IsNotValidation Then
                        MainForm.ScreenCriticalError(Me)
                    End If
                End If
            End Try

        End Sub


        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' The View must already exist, so Initialise has to run before this.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        ''' <summary>
        ''' Before Initialise builds Fields, the property returns Nothing and tab stepping does
        ''' nothing.
        ''' </summary>
        Public Overrides Sub SelectNext()

            If Fields IsNot Nothing Then
                If Fields.Tabs IsNot Nothing Then
                    Fields.Tabs.SelectNext()
                End If
            End If

        End Sub

        Public Overrides Sub SelectPrevious()

            If Fields IsNot Nothing Then
                If Fields.Tabs IsNot Nothing Then
                    Fields.Tabs.SelectPrevious()
                End If
            End If

        End Sub

        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If

        End Sub

        ''' <summary>
        ''' Walks the panel's tab order by recursion and skips controls whose TabStop is off.
        ''' currentIndex counts the steps and limit caps them: the first call makes the index 1, and
        ''' the call that makes it 51 returns Nothing, so a chain with no tab stops ends after 50
        ''' steps.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextControl As Control = Me.Screen.GetNextControl(currentControl, isForward)

            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            Else
                Return nextControl
            End If

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' With the three Trues, only tab-stop controls are chosen, nested children are
            ' included, and the search wraps past the last control.
            Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)

        End Sub

#End Region

    End Class
End Namespace
