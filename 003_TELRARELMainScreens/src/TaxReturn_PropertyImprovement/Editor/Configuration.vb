' Sets up and runs the rental property improvement screen. Initialise checks the security group
' first, then creates Fields, DataBinder, BusinessLogic, Controller and View once each; Controller
' has to come after Fields and BusinessLogic because its constructor attaches their handlers.
' ShowScreen clears the cached data and resets the filter combo and grid with events suppressed,
' then calls Refresh. Refresh reloads control data and main tab filter data only when stale, then
' refreshes the grid, the state permissions and the focus. State is a read-only snapshot of three
' flags.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.DataContracts
Imports TELRAREL.Common.Enums
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Utilities.ValidationCollection

Namespace TaxReturn_PropertyImprovement.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "-- Screen Events --"
#Region "-- Alias --"
' LAYOUT ALIAS
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Set to True only inside Refresh while tab filter data reloads; BusinessLogic's grid and
    ''' state refreshes return early while it is set.
    ''' </summary>
    Property IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' Cleared by Initialise and set by Refresh after a grid pass that did not abort; while it is
    ''' False, Refresh always reloads the tab filters.
    ''' </summary>
    Property MainTab_IsInitialised As Boolean = False


#End Region
#Region "-- Properties --"
    Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = False

    Friend Property IsResetOnSave As Boolean = False

    ' - Entity References
    Friend ReadOnly Property Screen As Object
        Get
            ' Typed as Object, so calls such as ActiveControl or GetNextControl on it are bound at
            ' run time.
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
            Return DirectCast(_fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control is named exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region "-- Screen Methods --"
    Public Overrides Sub Initialise(newSpawnParameters As ISpawnParameters)
        ' DirectCast throws if the spawn parameters are of another type.
        Me.SpawnParameters = DirectCast(newSpawnParameters, SpawnParameters)
        IsInitialised = False

        MainTab_IsInitialised = False

        Call ClearAbortAndClose()
        DialogWidth = 820

        DialogHeight = 496

        ScreenName = "TaxReturn_PropertyImprovement.Editor"
        ScreenTitle = "Rental Property Improvement"

        ' Access is checked before any part of the screen is built, so a denied user returns here
        ' with no fields, binder or handlers created.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
            Return
        End If

        Try
            ' Each part is created only when Nothing, so calling Initialise again reuses the
            ' existing instances and does not attach the Controller's handlers twice.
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
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then
                Call MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .Main_AddTaxPropertyImprovementButton.ControlPermissions.ApplyPermissionType()
            .Main_TaxPropertyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the combo and grid are reset, then turned back on before
        ' Refresh so that later changes reach the handlers.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing


        TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM = Nothing

        ' Reset the bound control before setting unfiltered dataset
        ' This will set grid and dropdown to be empty before the filter is applied
        ' Setting the datasource to Null will disable the value selection for the combo
        Me.Fields.Main_TaxPropertyIDFilterComboBox.SelectedValue = Nothing
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False

        'start the filtering mechanism
        Call Refresh()

        'Setting Control Initial Values
        Me.DataBinder.SetControlInitialValues()

        IsCloseOnSave = False

        ' Set last, so only Refresh calls after ShowScreen can reuse valid cached data.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            ' For example, with IsInitialised True, no dirty binder and valid SCREENDATA, this
            ' reload is skipped and only the tab and grid steps run.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                Dim c As New RefreshProgressHelper
                c.ShowHelper("Loading Screen Control Data, Please Wait...", "Refresh Screen Control Data")
                Try
                    _dataBinder.RefreshControls()
                Finally
                    c.CloseHelper()
                End Try
            End If
            IsContentShowing = True


            IsScreenTabFilterRefreshInProgress = True
            If Not MainTab_IsInitialised OrElse Not TAB_MAIN_FILTER_DATA.IsValid(Me.Fields) Then
                Dim c As New RefreshProgressHelper
                c.ShowHelper("Loading Main Tab Data, Please Wait...", "Refresh Screen Control Data")
                Try
                    _dataBinder.RefreshTabFilters_MainTab()
                Finally
                    c.CloseHelper()
                End Try
            End If
            IsScreenTabFilterRefreshInProgress = False

            If IsContentShowing Then
                _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If

            ' The grid refresh reports its own errors through SetAbortAndClose, so this check
            ' stops the tab from being marked initialised after a failed load.
            If IsAbortAndClose Then Return

            MainTab_IsInitialised = True


            ' Runs after the filter flag has been cleared, so RefreshState does not return early
            ' here.
            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                Call MainForm.RefreshMenuItems()
            End If

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' The critical error is shown only when IsNotValidation is also set.
            If IsAbortAndClose AndAlso IsNotValidation Then
                Call MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
#End Region
#End Region
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub
    ''' <summary>
    ''' Steps past controls that are not tab stops by calling itself again, and gives up with
    ''' Nothing after limit steps: with the default of 50, the 51st call returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, True, currentIndex, limit)
        End If

        Return nextControl
    End Function
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Wraps past the last control and includes controls nested in containers, stopping only at
        ' tab stops.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
End Class

''' <summary>
''' Set only through the constructor, so each snapshot stays fixed once built; a default State has
''' all three flags False.
''' </summary>
Public Structure State
    Public Sub New(HasNoTaxPropertyImprovement As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
        Me.HasNoTaxPropertyImprovement = HasNoTaxPropertyImprovement
        Me.IsNotValidNationality = IsNotValidNationality
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

    Public ReadOnly Property HasNoTaxPropertyImprovement As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

End Structure

''' <summary>
''' Reads .BusinessLogic and .Fields in its constructor, so both must exist before it is created, as
''' Initialise ensures.
''' </summary>
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            ' ------------------------------------------------------- SubClass Initialisers HERE -------------------------------------------------------- '
            ' - Button Event Handlers;
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Main_AddTaxPropertyImprovementButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXPROPERTYIMPROVEMENTBUTTON_Click

            ' Grid Events
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            ' Double-clicks pass through Grid_RowDoubleClick, which runs the edit button action
            ' only when that column's permissions allow it.
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            ' GRIDTABCOMBOBOX
            ' - Determine whether a new API call has been made for the Grid Tab
            ' Event for Filter Combo for Tab Grid
            AddHandler .Fields.Main_TaxPropertyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxPropertyIDFilterComboBox_SelectedValueChanged

        End With
    End Sub

End Class
End Namespace
