' Builds and drives the Tax Home History editor screen. Initialise checks the user's "TDO
' Submissions" permission and then creates Fields, DataBinder, BusinessLogic, Controller and View,
' each sharing this Configuration. ShowScreen clears the SCREENDATA and Grid_DATA caches and calls
' Refresh. Refresh reloads the context through DataBinder when needed, has BusinessLogic refresh
' the grids and state, and focuses the initial control. Failures in either step go through
' SetAbortAndClose and end in ScreenCriticalError.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_HomeHistory.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private Members"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Defaults are to close after save and not reset; both flags are exposed as Friend properties
    ''' for the screen's other classes.
    ''' </summary>
    Private _IsCloseOnSave As Boolean = True
    Private _IsResetOnSave As Boolean = False

#End Region

#Region "Public Properties"

    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

#End Region

#Region "Friend Properties"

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
    
    Friend ReadOnly Property Screen As Object
        Get
            Return MyBase.DialogForm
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
            Return MyBase._fields
        End Get
    End Property

    ''' <summary>
    ''' Is the Cancel button the active control on the Screen
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Screen is typed Object, so ActiveControl is resolved late-bound, and only a control
            ' named exactly "CancelButton" counts.
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

#End Region

#Region "Overridable Configuration Methods - Initialise, ApplyInitialPermissions, ShowScreen"

    Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = parameters

        ' Resetting IsInitialised makes the next RefreshControls reseed the field values from
        ' SpawnParameters and makes Refresh reload controls.
        MyBase.IsInitialised = False

        MyBase.ClearAbortAndClose()
        MyBase.DialogWidth = 620
        MyBase.DialogHeight = 476
        MyBase.ScreenName = "TaxReturn_HomeHistory.Editor"
        MyBase.ScreenTitle = "Tax Home History"

        ' The permission check runs before any screen component is created, so a denied user gets
        ' no Fields, binder or logic objects.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
            MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        ' Controller's constructor attaches handlers to Fields and BusinessLogic, so both must
        ' exist before it is created. The Nothing checks let a repeated Initialise reuse existing
        ' instances.
        Try
            If MyBase._fields Is Nothing Then
                MyBase._fields = New Fields(Me)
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

        Catch e As ScreenDataException
            MyBase.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

        Catch ex As Exception
            MyBase.SetAbortAndClose(ex, , , , , , "Initialise")

        Finally
            ' The Finally block reports a critical error for both catch paths, and for any abort
            ' flag already set.
            If MyBase.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        ' Only the add button's permissions are applied here; Refresh_Grid applies the grid's
        ' permissions after loading.
        Me.Fields.Main_AddTaxHomeHistoryButton.ControlPermissions.ApplyPermissionType()
    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the caches and grid are cleared, so the clearing does not
        ' fire grid or field handlers.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, so controls reload from the database.
        ' The flag is set only after the initial values.
        Me.Refresh()
        Me.DataBinder.SetControlInitialValues()

        MyBase.IsInitialised = True

    End Sub

#End Region

#Region "Overridable Configuration Methods - Refresh, GetScreenView"

    Public Overrides Sub Refresh()
        Try
            ' Controls reload on the first show, when the binder is dirty, or when SCREENDATA is
            ' not valid; otherwise current field values are kept.
            If MyBase.IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then
                _dataBinder.RefreshControls()
            End If

            MyBase.IsContentShowing = True

            If MyBase.IsContentShowing Then
                _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If

            ' Grid refresh can set the abort flag inside Refresh_Grid's own handler, so state and
            ' focus are skipped after a failed load.
            If MyBase.IsAbortAndClose Then Exit Sub

            _businessLogic.RefreshState()

            Me.SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

        Catch e As ScreenDataException
            MyBase.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

        Catch ex As Exception
            MyBase.SetAbortAndClose(ex)

        Finally
            ' An abort that is marked as validation does not raise the critical error screen.
            If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If


        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

#End Region

#Region "Overridable Configuration Methods - KeyDown"

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#End Region


    ''' <summary>
    ''' Sets the focus to the initial control of the Screen
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If

    End Sub

    ''' <summary>
    ''' Walks the tab order and recursively skips controls whose TabStop is False. currentIndex
    ''' counts the steps, and the walk gives up with Nothing after limit steps. Example: from A, if
    ''' B is not a tab stop and C is, B is reached at step 1 and C is returned at step 2.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1

        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        End If

        Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Unlike GetNextControl, this moves focus itself and wraps around the end of the tab
        ' order.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


End Class

''' <summary>
''' Holds three read-only flags that are set only through the constructor; the underscored names are
''' the auto-properties' backing fields.
''' </summary>
Public Structure State

    Public ReadOnly Property HasNoTaxHomeHistory As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(HasNoTaxHomeHistory As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
        _HasNoTaxHomeHistory = HasNoTaxHomeHistory
        _IsNotValidNationality = IsNotValidNationality
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

End Structure
End Namespace
