' Sets up the FBAR editor screen and drives its show and refresh cycle. Initialise checks the
' security group, sets the dialog size and title, and creates the screen's collaborators once
' each. ShowScreen clears the cached data and the grid, calls Refresh, then sets the initial
' control values and marks the screen initialised. Refresh reloads controls when needed, refreshes
' the grid and then the button permissions, and sets focus. The remaining members give the other
' classes access to the dialog, its fields and its collaborators, and move focus between controls.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main
Imports TELRAREL.Main.Screens.TaxReturn_FBAR.Editor

Namespace TaxReturn_FBAR.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

#Region "Privates"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

    Sub New()
        Me.IsCloseOnSave = True
        Me.IsResetOnSave = False
    End Sub

    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean


    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        ' Clearing this flag forces the first Refresh to reload the controls and grid whether or
        ' not they are dirty.
        IsInitialised = False

        ClearAbortAndClose()
        DialogWidth = 820
        DialogHeight = 476
        ScreenName = "TaxReturn_FBAR.Editor"
        ScreenTitle = "FBAR"

        ' Permission is checked before anything is built, and Exit Sub leaves the collaborators
        ' uncreated.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group",
                         "You do not have permission to access to this screen",
                         "Initialise")
            Exit Sub
        End If

        Try
            ' Each object is created only if it is missing, so calling Initialise again reuses the
            ' existing ones. The Controller must come after Fields and BusinessLogic, because its
            ' constructor wires their events.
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
        Fields.Main_AddTaxFBARButton.ControlPermissions.ApplyPermissionType()
    End Sub

    Public Overrides Sub ShowScreen()
        ' The caches are nulled and the grid emptied with this flag set, and it is cleared again
        ' before Refresh runs.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing

        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        Refresh()

        DataBinder.SetControlInitialValues()

        ' IsInitialised becomes True only after Refresh, so the first Refresh always takes the
        ' reload path.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then _dataBinder.RefreshControls()
            IsContentShowing = True
            ' IsContentShowing was just set True, so the grid refresh always runs here.
            If IsContentShowing Then
                _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If
            ' An abort raised during the grid refresh stops the method before the button state and
            ' focus are touched.
            If IsAbortAndClose Then Exit Sub

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()


        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' The critical-error screen appears only when IsNotValidation also holds.
            If IsAbortAndClose AndAlso IsNotValidation Then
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
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.[Select]()
        End If
    End Sub

    ''' <summary>
    ''' The method skips controls that are not tab stops by calling itself. Each call raises
    ''' currentIndex, and once it passes the limit the result is Nothing. For example, after 50
    ''' skipped controls the index is 51, which is more than 50, so Nothing is returned and the
    ''' search cannot recurse forever.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        Dim nextControl As Control

        currentIndex += 1

        If currentIndex > limit Then Return Nothing

        nextControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If (Not nextControl Is Nothing AndAlso Not nextControl.TabStop) Then
            nextControl = GetNextControl(nextControl, True, currentIndex, limit)
        End If

        Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' This moves only between tab stops, including nested controls, and wraps from the last
        ' control to the first.
        Screen.[SelectNextControl](ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Typed as Object, so the calls made through it are late-bound against the dialog form.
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
            ' Casts the base class's _fields, which Initialise fills with this screen's Fields.
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property


End Class
End Namespace
