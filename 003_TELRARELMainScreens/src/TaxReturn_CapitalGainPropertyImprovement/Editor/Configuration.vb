' Sets up the improvement-list dialog and holds the State snapshot that its business logic reads.
' Initialise checks group permission, sizes and titles the dialog, and creates the fields, binder,
' business logic, controller and view once, reusing them on later calls. ShowScreen clears the
' cached data and the filter while events are suppressed, then runs Refresh, which reloads the
' controls, tab filters and grid as needed before applying state and focus. The IsInitialised,
' MainTab_IsInitialised and IsScreenTabFilterRefreshInProgress flags, shared with the business
' logic, decide which of these steps repeat. Key presses and tab-order helpers are passed through
' to the business logic or the dialog form.
Imports System
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces

#Region "External Namespaces"

#End Region

Namespace TaxReturn_CapitalGainPropertyImprovement.Editor

''' <summary>
''' An immutable snapshot of the three flags that deny the add button, the grid and the grid edit
''' button.
''' </summary>
Public Structure State
    Public ReadOnly Property HasNoTaxCapitalGainPropertyImprovement As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal HasNoTaxCapitalGainPropertyImprovement As Boolean,
                    ByVal IsNotValidNationality As Boolean,
                    ByVal TaxReturnStatusID_IsFinal As Boolean)

        Me.HasNoTaxCapitalGainPropertyImprovement = HasNoTaxCapitalGainPropertyImprovement
        Me.IsNotValidNationality = IsNotValidNationality
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal

    End Sub

End Structure

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Non Generated Code"

#End Region

#Region "Generated"

    ''' <summary>
    ''' These are created only in Initialise, and only while still Nothing, so repeated
    ''' initialisation keeps the same instances.
    ''' </summary>
    Private _view As View 'general
    Private _dataBinder As DataBinder ' general
    Private _businessLogic As BusinessLogic ' general
    Private _controller As Controller ' general

    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    Public Property MainTab_IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Typed as Object, so members used through it, such as ActiveControl and GetNextControl, are
    ''' bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm()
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

    Friend Property IsCloseOnSave As Boolean = False
    Friend Property IsResetOnSave As Boolean = False
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    ''' <summary>
    ''' When the group permission is Denied, AccessDenied is called and no collaborators are
    ''' created. Resetting both initialised flags makes the next Refresh reload the controls and the
    ''' tab filters.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        IsInitialised = False
        MainTab_IsInitialised = False

        ClearAbortAndClose()
        DialogWidth = 820
        DialogHeight = 496
        ScreenName = "TaxReturn_CapitalGainPropertyImprovement.Editor"
        ScreenTitle = "Real Property Improvement"

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.Denied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")

        Else

            Try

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
            Catch expScreenDataException As ScreenDataException
                SetAbortAndClose(expScreenDataException, expScreenDataException.Message, expScreenDataException.ParameterText, expScreenDataException.UserErrorMessage)
            Catch exception As System.Exception
                SetAbortAndClose(exception)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Applies permissions only to the add button and the filter combo; the grid's permissions are
    ''' set during refresh.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .Main_AddTaxCapitalGainPropertyImprovementButton.ControlPermissions.ApplyPermissionType()
            .Main_TaxCapitalGainPropertyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    ''' <summary>
    ''' Events are suppressed while the caches and the filter selection are cleared, so the combo's
    ''' SelectedValueChanged handler does not refresh mid-reset. IsInitialised is set last, so this
    ''' first Refresh still sees it False and reloads the controls and the grid.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        WFSV.IsSuppressEvents = True ' begin suppress events

        SCREENDATA.CacheItem = Nothing
        TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM = Nothing
        Fields.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False 'end suppress events

        Refresh()
        DataBinder.SetControlInitialValues()
        IsCloseOnSave = False
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            If Not IsInitialised OrElse
                    _dataBinder.IsDirty OrElse
                    Not SCREENDATA.IsValid Then

                _dataBinder.RefreshControls()

            End If

            IsContentShowing = True

            ' While this flag is True, RefreshGrids_MainTab and RefreshState return without work,
            ' so events raised by filter reloading are ignored. The grid is refreshed explicitly
            ' after the flag clears.
            IsScreenTabFilterRefreshInProgress = True
            If Not MainTab_IsInitialised OrElse
                    Not TAB_MAIN_FILTER_DATA.IsValid(Fields) Then

                _dataBinder.RefreshTabFilters_MainTab()

            End If

            IsScreenTabFilterRefreshInProgress = False

            If IsContentShowing Then

                _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

            End If

            ' An abort raised during the grid refresh skips the state, focus and menu updates.
            ' MainTab_IsInitialised then stays False, so the filters reload on the next Refresh.
            If IsAbortAndClose Then
                Return
            End If

            MainTab_IsInitialised = True

            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch expScreenDataException As ScreenDataException
            SetAbortAndClose(expScreenDataException, expScreenDataException.Message, expScreenDataException.ParameterText, expScreenDataException.UserErrorMessage)
        Catch exception As System.Exception
            SetAbortAndClose(exception)
        Finally
            ' A critical error is reported only when the abort is not a validation case.
            If IsAbortAndClose AndAlso
                   IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen

    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.[Select]()
        End If

    End Sub

    ''' <summary>
    ''' Skips controls without TabStop by recursing from the control just found, and steps after the
    ''' first always move forward. The counter caps the search: with the default limit of 50, the
    ''' 51st call returns Nothing instead of looping over a tab order with no stops.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control

        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As Control
        nextControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
        Else
            Return nextControl
        End If

    End Function

    ''' <summary>
    ''' Lets the form wrap past the last control and enter nested containers, choosing only tab-stop
    ''' controls.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)

        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

#End Region

End Class
End Namespace
