' Sets up and drives the dialog that lists a tax return's non-US employment stock options, acting
' as the hub through which the fields, data binder, business logic, controller and view reach each
' other. Initialise checks the user's group permission and builds those parts, ShowScreen clears
' cached data and calls Refresh, and Refresh rebinds controls and the grid, recomputes permissions
' and restores focus. Each step routes exceptions into the abort-and-close flag and shows a
' critical error when the flag is set.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.Structures
Imports TELRAREL.Entities
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_NonUSEmploymentStockOption.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Standard Methods "

        ''' <summary>
        ''' Resets the abort flag and the initialised state so a reused configuration starts fresh,
        ''' then fixes the dialog size, name and title before the security check.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 1220
            DialogHeight = 496
            ScreenName = "TaxReturn_NonUSEmploymentStockOption.Editor"
            ScreenTitle = "Non-US Employment Equity-based Compensation"

            ' Check if user has permission to access screen
            ' ----------------------------------------------
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.NoAccess Then
                AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                ' Each part is created only if it is missing. The order matters: the Controller
                ' constructor wires events from Fields to BusinessLogic handlers, so both must
                ' already exist.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            Me.Fields.Main_AddTaxEmploymentStockOption_NonUSButton.ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Events are suppressed while the cached screen and grid data and the grid rows are
        ''' cleared, then turned back on before Refresh so the reload runs with events live.
        ''' IsInitialised is set only at the end, so this Refresh sees an uninitialised screen and
        ''' rebinds every control and the grid.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            Grid_DATA.CacheItem = Nothing

            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False
            Refresh()
            Me.DataBinder.SetControlInitialValues()
            IsCloseOnSave = False
            IsInitialised = True
        End Sub

        ''' <summary>
        ''' The order is binding, then grid, then permissions, because RefreshState reads field
        ''' values that the binding has just loaded. An abort raised while the grid refreshes stops
        ''' the remaining steps.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                ' Controls are rebound only on first show, when the binder has unsaved changes, or
                ' when the cached screen data is no longer valid.
                If IsInitialised = False _
                    OrElse _dataBinder.IsDirty = True _
                    OrElse SCREENDATA.IsValid = False _
                    Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True
                If IsContentShowing = True Then
                    _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                End If
                If IsAbortAndClose = True Then Exit Sub ' ====================================================>

                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' The critical-error screen appears only when IsNotValidation also holds alongside
                ' the abort flag.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        ''' <summary>
        ''' Walks from the given control to the next control, recursing past controls whose TabStop
        ''' is off. currentIndex counts steps: the first call makes it 1, and with the default limit
        ''' of 50 the search returns Nothing after 50 steps, so a run of non-tab-stop controls
        ''' cannot recurse without end. Nothing is also returned when the form gives no next
        ''' control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If ctl IsNot Nothing Then
                    If ctl.TabStop = False Then
                        Return GetNextControl(ctl, True, currentIndex, limit)
                    Else
                        Return ctl
                    End If
                End If
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Unlike GetNextControl, this moves focus itself, wrapping around the form and descending
        ''' into nested containers.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

#End Region

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _SpawnParameters As SpawnParameters
        Private _IsCloseOnSave As Boolean = False
        Private _IsResetOnSave As Boolean = False


#Region " Properties "
        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        ''' <summary>
        ''' ShowScreen resets this to False each time the screen is shown.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property
        Friend Property IsResetOnSave As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(value As Boolean)
                _IsResetOnSave = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as Object, so members such as ActiveControl are resolved at run time through late
        ''' binding.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return DialogForm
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
        ''' True when the control that has focus on the dialog is named CancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

    End Class
End Namespace
