' Sets up and drives the non-US self-employment expense dialog: it checks the user's security
' group, creates the Fields, DataBinder, BusinessLogic, Controller and View that all share this
' object, and coordinates their refreshes. ShowScreen clears caches and the filter and then calls
' Refresh, which rebinds controls and tab filters, reloads the grid and then updates button state.
' BusinessLogic reads flags such as IsScreenTabFilterRefreshInProgress and MainTab_IsInitialised
' to decide when to skip or reload, so the order of steps in Refresh matters.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxSelfEmploymentExpense_NonUS.Editor

Namespace TaxReturn_NonUSSelfEmploymentExpense.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' While True, BusinessLogic's grid and state refreshes return early.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        Public Property MainTab_IsInitialised As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = False
        Friend Property IsResetOnSave As Boolean = False


        ''' <summary>
        ''' Typed Object, so calls made through Screen are resolved at run time.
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

        ''' <summary>
        ''' Hides the base Fields and casts the shared _fields to this screen's Fields type.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares by control name, so it depends on the cancel control being named
                ' exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            IsInitialised = False
            MainTab_IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 820
            DialogHeight = 511

            ScreenName = "TaxReturn_NonUSSelfEmploymentExpense.Editor"
            ScreenTitle = "Non-US Self-Employment Expenses"

            ' A denied user gets AccessDenied and none of the parts below are created.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                Return
            End If

            Try
                ' Each part is created only once, so a later Initialise reuses the existing
                ' objects.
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

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .Main_AddTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.ApplyPermissionType()
                .Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' The cache, filter and grid are cleared while WFSV.IsSuppressEvents is set, and it is
            ' cleared again before Refresh.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing

            TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM = Nothing
            Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False here, so this Refresh always rebinds controls and
            ' reloads grid data.
            Refresh()

            DataBinder.SetControlInitialValues()

            IsCloseOnSave = False
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are rebound on first show, when the binder is dirty, or when the cached
                ' screen data is not valid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
                IsContentShowing = True

                ' The flag is held only around rebinding the filters so that filter events raised
                ' meanwhile do not trigger grid or state refreshes.
                IsScreenTabFilterRefreshInProgress = True
                If Not MainTab_IsInitialised OrElse Not TAB_MAIN_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False

                If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                ' After an abort during the grid refresh, state and focus are left untouched.
                If IsAbortAndClose Then Return

                ' Set after the first full pass, so later refreshes rebuild filters only when
                ' TAB_MAIN_FILTER_DATA is not valid.
                MainTab_IsInitialised = True
                _businessLogic.RefreshState()

                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
                Return

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' CALL CRITICAL ERROR HANDLER IF CALLED IN FINALLY BLOCK. SEE BaseController FOR EXPLANATION
                If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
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

        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' Each recursive step raises currentIndex; with the default limit of 50 the 51st call
            ' returns Nothing, which stops long chains of controls without tab stops.
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
                ' Recurses past controls with TabStop False until it finds a tab stop, reaches
                ' Nothing or hits the limit.
                Return GetNextControl(ctl, True, currentIndex, limit)
            End If

            Return ctl
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
    End Class
End Namespace
