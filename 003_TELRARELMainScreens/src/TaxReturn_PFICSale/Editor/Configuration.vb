' Sets up and refreshes the PFIC sale list dialog: it checks the user's permission, builds the
' screen's parts, clears cached data when the screen is shown, and runs the refresh sequence.
' Initialise creates Fields, DataBinder, BusinessLogic, Controller and View, which ShowScreen and
' Refresh then rely on. Refresh reloads controls, then reloads tab filters while
' IsScreenTabFilterRefreshInProgress is set, then refreshes grids and state, and stops early on an
' abort. State is a read-only snapshot of three permission flags that BusinessLogic fills.
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_PFICSale.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' True only during the tab filter reload in Refresh; the grid and state refreshes in
        ''' BusinessLogic return early while it is set.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Cleared on Initialise and set after the first Refresh that does not abort, so the tab
        ''' filters are always reloaded the first time.
        ''' </summary>
        Public Property MainTab_IsInitialised As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = False
        Friend Property IsResetOnSave As Boolean = False

        Public Sub New()
        End Sub

#Region " PROPERTIES "

        Friend ReadOnly Property Screen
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
        ''' Compares the focused control by name, so this depends on the cancel control keeping the
        ''' name CancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "   BASE CONFIGURATION   "

        Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            SpawnParameters = parameters

            IsInitialised = False
            MainTab_IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 505

            ScreenName = "TaxReturn_PFICSale.Editor"
            ScreenTitle = "Passive Foreign Investment Sale Details"

            ' The permission check comes before any parts are built, so on a first call a denied
            ' user returns with Fields and the other parts still unset.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
                Return
            End If

            Try
                ' Fields is built first because the other parts take this configuration.
                ' Controller needs Fields and BusinessLogic to exist before it attaches its
                ' handlers. The Is Nothing checks reuse parts on a later Initialise.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .Main_AddTaxPFICSaleButton.ControlPermissions.ApplyPermissionType()
                .Main_TaxPFICIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' The caches and filter combo are reset with events suppressed, so clearing
            ' SelectedValue does not drive a grid refresh before the Refresh below.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            TAB_MAIN_FILTER_DATA.TaxPFICID_CACHEITEM = Nothing
            Fields.Main_TaxPFICIDFilterComboBox.SelectedValue = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, which forces the control and grid
            ' reloads; IsInitialised is set only afterwards.
            Refresh()
            DataBinder.SetControlInitialValues()
            IsCloseOnSave = False
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
                IsContentShowing = True

                ' The flag blocks the grid and state refreshes that filter combo changes could
                ' trigger while filters reload; the grids are then refreshed once, explicitly,
                ' below.
                IsScreenTabFilterRefreshInProgress = True
                If Not MainTab_IsInitialised OrElse Not TAB_MAIN_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False

                If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                ' On abort, MainTab_IsInitialised stays False, so the next Refresh reloads the tab
                ' filters again.
                If IsAbortAndClose Then Exit Sub

                MainTab_IsInitialised = True
                _businessLogic.RefreshState()
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Only aborts outside validation are reported as critical screen errors here.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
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

#Region "   Retrieved Members   "

        ''' <summary>
        ''' Walks the dialog's tab order and recurses past controls whose TabStop is False.
        ''' currentIndex counts the calls, so with limit 50 it gives up and returns Nothing on the
        ''' 51st.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then Return GetNextControl(ctl, True, currentIndex, limit)
            Return ctl
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this wraps around the end of the tab order and lands only on
            ' tab stops.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

#End Region

#End Region

    End Class

    ''' <summary>
    ''' Read-only snapshot read by BusinessLogic; its default value has all three flags False.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoTaxPFICSale As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public Sub New(HasNoTaxPFICSale As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
            _HasNoTaxPFICSale = HasNoTaxPFICSale
            _IsNotValidNationality = IsNotValidNationality
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub
    End Structure
End Namespace
