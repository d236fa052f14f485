' Sets up and drives the Non-US employment income editor dialog on top of the framework's base
' Configuration. Initialise checks the user's permission, then builds the Fields, DataBinder,
' BusinessLogic, Controller and View helpers, each constructed with this object. ShowScreen clears
' cached screen data, refreshes, and loads the initial control values. Refresh reloads controls
' when needed and reapplies permissions, state and focus. Failures in these steps go to
' SetAbortAndClose, and an abort hands the screen to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels.Views
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace TaxEmployment.Editor
Partial Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Sub New()
        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub


    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean

    Friend Property IsResetOnSave As Boolean


    ''' <summary>
    ''' Typed as Object, so calls through Screen such as ActiveControl and SelectNextControl are
    ''' bound late, at run time, against whatever DialogForm holds.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.DialogForm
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
            ' Casts the base class's _fields to this screen's Fields; Initialise creates it if it
            ' is still Nothing.
            Return CType(_fields, Fields)
        End Get
    End Property


    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares by control name, so this is True only for a control named exactly
            ' "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property


    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' IsInitialised is cleared here so that the next Refresh reloads the controls and
        ' ShowScreen can mark the screen ready again.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.DialogWidth = 620
        Me.DialogHeight = 400
        Me.ScreenName = "TaxEmployment.Editor"
        Me.ScreenTitle = "Non-US Employment Income"

        ' An Access Denied permission on the TDO Submissions group stops setup here, so none of
        ' the helpers are built.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")

        Else

            Try

                ' Each helper is created only when missing, so calling Initialise again keeps the
                ' existing instances.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch e As ScreenDataException

                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxEmployment\TaxEmployment.Editor\Configuration.vb")
            Catch ex As Exception

                SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxEmployment\TaxEmployment.Editor\Configuration.vb")

            Finally

                ' This runs after either catch, so any failure while building the helpers is
                ' reported as a critical screen error.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

            End Try

        End If

    End Sub


    Public Overrides Sub ApplyInitialPermissions()
        With Fields

            .IncomeAmtTextBox.ControlPermissions.ApplyPermissionType
            .IncomeAmtTextBox_Label.ControlPermissions.ApplyPermissionType
            .OtherIncomeTypeNameTextBox.ControlPermissions.ApplyPermissionType
            .OtherIncomeTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .TaxAmtTextBox.ControlPermissions.ApplyPermissionType
            .TaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType
            .TaxEmployerIDComboBox.ControlPermissions.ApplyPermissionType
            .TaxEmployerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType
            .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .IncomeTypeIDComboBox.ControlPermissions.ApplyPermissionType
            .IncomeTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .TaxPeriodIDComboBox.ControlPermissions.ApplyPermissionType
            .TaxPeriodIDComboBox_Label.ControlPermissions.ApplyPermissionType

            .MainSaveButton.ControlPermissions.ApplyPermissionType
            .MainDeleteButton.ControlPermissions.ApplyPermissionType

        End With
    End Sub


    Public Overrides Sub ShowScreen()

        ' Event suppression is on while the cached item and the four combo box cache items are
        ' cleared.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing

        SCREENDATA.TaxEmployerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
        SCREENDATA.IncomeTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxPeriodIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        ' Refresh runs before SetControlInitialValues and before IsInitialised is set, so on the
        ' first show Not IsInitialised is True and the controls are always reloaded.
        Refresh
        ' Pressing Enter in the dialog clicks the save button.
        Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        Me._DataBinder.SetControlInitialValues
        Me.IsInitialised = True

    End Sub


    Public Overrides Sub Refresh()

        Try

            ' Controls are reloaded on the first show, when the binder is dirty, or when the
            ' screen data fails IsValid; otherwise the current values stay.
            If Not Me.IsInitialised OrElse Me._DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then Me._DataBinder.RefreshControls()

            Me.IsContentShowing = True

            ' Permissions are refreshed first, then state, and focus is placed last.
            Me._BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Screen)
            Me._BusinessLogic.RefreshState()
            Me.SelectInitialControl

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems

        Catch e As ScreenDataException

            SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxEmployment\TaxEmployment.Editor\Configuration.vb")
        Catch ex As Exception

            SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxEmployment\TaxEmployment.Editor\Configuration.vb")
        Finally

            ' Unlike in Initialise, an abort escalates here only when IsNotValidation is also set.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub


    Public Overrides Function GetScreenView() As LayoutPanel
        ' Requires Initialise to have created _view first.
        Return _view.CreateScreen
    End Function


    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _BusinessLogic.KeyDown(key)
    End Sub


    ''' <summary>
    ''' A preset InitialControl wins; otherwise focus falls back to the first tab stop through
    ''' SelectFirstControl.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus() : Me.InitialControl.Select()
        Else
            Me.SelectFirstControl
        End If

    End Sub


End Class
End Namespace
