' Builds and runs the US Employment editor screen. Initialise creates the fields, custom methods,
' data binder, business logic, controller and view, each given this configuration so they can
' reach one another through its properties. ShowScreen clears cached screen data and the grid with
' events suppressed, then Refresh rebinds controls where needed and updates grids, permissions,
' state and focus. Exceptions in Initialise and Refresh are passed to SetAbortAndClose, and a set
' abort flag leads to MainForm.ScreenCriticalError. State is a fixed set of flags, and Controller
' connects control events to BusinessLogic handlers.
Imports TELRAREL.Common.Enumerations
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings


Namespace TaxReturn_USEmploymentIncome.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each component field is built only while it is Nothing, so a repeated Initialise keeps
        ''' the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' ShowScreen sets this back to False each time the screen is shown.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = False
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' The property is typed Object, so calls made through it, such as ActiveControl,
        ''' GetNextControl and SelectNextControl, are bound late at run time.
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
                ' Casts the base class's _fields to this screen's Fields type; it is Nothing until
                ' Initialise has created it.
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' True only when the focused control's Name is "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' DirectCast throws if the caller passes an ISpawnParameters of another type.
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

            ' The screen is marked not initialised and the abort flags are cleared before any
            ' work, so the check in Finally reflects this run.
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 1020
            DialogHeight = 583

            ScreenName = "TaxReturn_USEmploymentIncome.Editor"
            ScreenTitle = "US Employment"

            ' This check runs outside the Try, and on Access Denied it returns before any
            ' component is created or _customMethods.Initialise is called.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied _
            Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                ' Order matters: Controller's constructor reads config.Fields and
                ' config.BusinessLogic to attach handlers, so both must exist before it runs.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' Controller is built only once because every construction adds another handler to
                ' each control event, so a second instance would run each BusinessLogic handler
                ' twice.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' Runs last, after all components are in place.
                _customMethods.Initialise()

            Catch sde As ScreenDataException
                ' ScreenDataException is caught before the general Exception because VB uses the
                ' first matching Catch; it supplies the message, parameter text and user message.
                SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' Runs whether setup succeeded or failed, and raises the critical error whenever
                ' the abort flag ended up set.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Covers the three combo boxes, their labels, the add button and the save button;
        ''' MainCancelButton and Grid are not included.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .USEmploymentStockOptionFileYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
                .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .USEmploymentStockOptionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
                .USEmploymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .USEmploymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
                .Main_AddTaxEmploymentStockOption_USButton.ControlPermissions.ApplyPermissionType
                .MainSaveButton.ControlPermissions.ApplyPermissionType
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' With WFSV.IsSuppressEvents on, the screen cache, each combo box cache and the grid
            ' cache are cleared and the grid emptied, then the flag is turned off before Refresh
            ' reloads data.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.USEmploymentYNAnswerIDComboBox_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so Refresh always rebinds controls on first show;
            ' it becomes True only at the end of this method.
            Refresh()
            ' Makes Enter on the dialog press the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsCloseOnSave = False
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try

                ' Example: after ShowScreen, with IsInitialised True, IsDirty False and SCREENDATA
                ' valid, controls are not rebound and only grids, permissions, state and focus are
                ' refreshed.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If
                ' IsContentShowing is set True just before the test, so the grid refresh always
                ' runs.
                IsContentShowing = True

                If IsContentShowing Then

                    _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                End If

                ' If an abort has been set by this point, permissions, state and focus are left
                ' untouched.
                If IsAbortAndClose Then
                    Exit Sub
                End If

                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.State_Change, Nothing)

                _businessLogic.RefreshState()
                SelectInitialControl()

                'Only the menu screen will have the following Settings set to True
                If RENNONOR.IsRefreshMenuCount Then
                    'if another screen has the same security permissions as the menu screen
                    'it will also be refreshing the menu - condensing duplicate calls.
                    MainForm.RefreshMenuItems
                End If

            Catch sde As ScreenDataException
                SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' Unlike Initialise, a critical error is raised here only when IsNotValidation is
                ' also True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' _view exists only after Initialise has passed the permission check.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' An explicitly set InitialControl takes priority over the first control in tab order.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus
                InitialControl.Select
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order recursively, skipping controls whose TabStop is False, and returns
        ''' Nothing when the order runs out or after limit steps. Example: with limit 50, the first
        ''' call raises currentIndex from 0 to 1, and if the 51st candidate is reached the index
        ''' becomes 51 and Nothing is returned.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            Else
                Return nextControl
            End If

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' The arguments are forward, tabStopOnly, nested and wrap, so selection skips controls
            ' without a tab stop, enters child containers and wraps past the last control.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from Screen itself selects the first tab-stop control on the form; a
            ' NonMaskedTextBox then has its selection reset.
            Screen.SelectNextControl(Screen, True, True, True, True)

            If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Every flag is read-only and set once by the constructor; a default State has all flags
    ''' False.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoTaxEmploymentStockOption_US As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property USEmploymentStockOptionFileYNAnswerID_IsNotNo As Boolean
        Public ReadOnly Property USEmploymentStockOptionYNAnswerID_IsNotYes As Boolean
        Public ReadOnly Property USEmploymentYNAnswerID_IsNotYes As Boolean
        Public ReadOnly Property VersionNoEquals1 As Boolean

        ''' <summary>
        ''' Arguments are all Boolean and assigned in this order, so callers passing them by
        ''' position get no compile error if two are swapped.
        ''' </summary>
        Public Sub New(Add As Boolean, _
                       Edit As Boolean, _
                       HasNoTaxEmploymentStockOption_US As Boolean, _
                       IsNotValidNationality As Boolean, _
                       TaxReturnStatusID_IsFinal As Boolean, _
                       USEmploymentStockOptionFileYNAnswerID_IsNotNo As Boolean, _
                       USEmploymentStockOptionYNAnswerID_IsNotYes As Boolean, _
                       USEmploymentYNAnswerID_IsNotYes As Boolean, _
                       VersionNoEquals1 As Boolean)

            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoTaxEmploymentStockOption_US = HasNoTaxEmploymentStockOption_US
            Me.IsNotValidNationality = IsNotValidNationality
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            Me.USEmploymentStockOptionFileYNAnswerID_IsNotNo = USEmploymentStockOptionFileYNAnswerID_IsNotNo
            Me.USEmploymentStockOptionYNAnswerID_IsNotYes = USEmploymentStockOptionYNAnswerID_IsNotYes
            Me.USEmploymentYNAnswerID_IsNotYes = USEmploymentYNAnswerID_IsNotYes
            Me.VersionNoEquals1 = VersionNoEquals1
        End Sub
    End Structure

    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                ' Each handler is an instance method of BusinessLogic, and AddressOf on it throws
                ' if BusinessLogic is still Nothing.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxEmploymentStockOption_USButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXEMPLOYMENTSTOCKOPTION_USBUTTON_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                'The Grid RowDoubleClick event applies to Grid_Child only and not the Grid.
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.USEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USEmploymentStockOptionFileYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.USEmploymentStockOptionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USEmploymentStockOptionYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.USEmploymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USEmploymentYNAnswerIDComboBox_SelectedValueChanged

            End With
        End Sub
    End Class
End Namespace
