' Holds the state of the user selector dialog and builds and sequences its parts. Initialise
' stores the spawn parameters, resets the flags and creates Fields, DataBinder, BusinessLogic,
' Controller and View. ShowScreen then clears cached grid data and calls Refresh, which on first
' load fills the controls and main-tab filters from the spawn parameters and loads the grid. The
' parts reach each other through this object's properties. IsInitialised stays False until
' ShowScreen's first Refresh ends and decides whether fields are reset or kept.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace DBUser.Selector
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private Variables"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _IsScreenTabFilterRefreshInProgress As Boolean = False
    Private _MainTab_IsInitialised As Boolean = False
    ''' <summary>
    ''' When True, Refresh_Grid shows and loads the grid even with no user ID and no search text.
    ''' </summary>
    Private _IsDisplayOnLoad As Boolean = True

    Private _SpawnParameters As SpawnParameters

#End Region

#Region " Properties "
    Public Property IsScreenTabFilterRefreshInProgress As Boolean
        Get
            Return _IsScreenTabFilterRefreshInProgress
        End Get
        Set(value As Boolean)
            _IsScreenTabFilterRefreshInProgress = value
        End Set
    End Property

    Public Property MainTab_IsInitialised As Boolean
        Get
            Return _MainTab_IsInitialised
        End Get
        Set(value As Boolean)
            _MainTab_IsInitialised = value
        End Set
    End Property

    Public Property IsDisplayOnLoad As Boolean
        Get
            Return _IsDisplayOnLoad
        End Get
        Set(value As Boolean)
            _IsDisplayOnLoad = value
        End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property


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

    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return CType(MyBase.Fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property View As View
        Get
            Return _view
        End Get
    End Property


#End Region

#Region " Dialog methods "

    Public Overrides Sub Initialise(parameters As ISpawnParameters)
        ' This cast runs before the Try block, so a parameter object of another type raises its
        ' exception here without going through SetAbortAndClose.
        SpawnParameters = CType(parameters, Selector.SpawnParameters)
        IsInitialised = False
        MainTab_IsInitialised = False
        ClearAbortAndClose()

        'Default dialog settings, can be overridded in Initialise event
        DialogWidth = 1220
        DialogHeight = 476
        ScreenName = "DBUser.Selector"
        ScreenTitle = "Select User"

        Try
            ' Order matters: Controller's constructor wires handlers on Fields and BusinessLogic,
            ' so both must exist first; the Nothing checks stop a second Initialise from building
            ' another Controller and adding the handlers again.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If (IsAbortAndClose) Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .SearchTextBox.ControlPermissions.ApplyPermissionType()
            .MainCancelButton.ControlPermissions.ApplyPermissionType()
            .MainClearButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Clearing the cache and the grid first leaves no rows from an earlier showing; Refresh
        ' then runs with IsInitialised still False, so it takes the full first-load path before
        ' the flag is set.
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        Refresh()
        IsInitialised = True
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
    End Sub

    Public Overrides Sub Refresh()
        Try
            IsContentShowing = True
            ' First load only: controls and filters are reset and filled from the spawn
            ' parameters, while later refreshes keep what the user entered.
            If Not IsInitialised Then
                _dataBinder.RefreshControls()
                IsScreenTabFilterRefreshInProgress = True
                _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False
            End If

            If Not Fields.Grid.IsInitialised Then
                Fields.Grid.Initialise()
            End If
            ' The grid is reloaded on first load, when it reports itself dirty or when the cached
            ' data is not valid; otherwise the existing rows stay.
            If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                If IsContentShowing Then
                    _dataBinder.Refresh_Grid()
                End If
            End If

            SelectInitialControl()
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then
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

    Public Overrides Sub SelectInitialControl()
        SelectFirstControl()
    End Sub

    Friend Sub SelectFirstControl()
        ' With the screen as the start control and forward, tab-stop-only, nested and wrap all
        ' True, this selects the first tab-stop control on the screen.
        Screen.SelectNextControl(Screen, True, True, True, True)
    End Sub


#End Region

#Region "Language"

#End Region
End Class
End Namespace
