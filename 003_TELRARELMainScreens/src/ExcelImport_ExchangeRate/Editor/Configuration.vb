' Holds the state of the exchange-rate import dialog and builds and drives the parts that make up
' the screen. Initialise must run first: it checks Admin access and creates the components, in an
' order their constructors depend on. ShowScreen then refreshes, sets the button captions and
' marks the screen initialised, and each Refresh rebinds controls when needed, reapplies
' permissions and selects the first control. Screen exposes the dialog form as Object, so focus
' navigation on it is late bound at runtime.
Option Explicit On

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace ExcelImport_ExchangeRate.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


#Region "Component References"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult
    ''' <summary>
    ''' True by default, so a successful save closes the dialog with OK; when False, a successful
    ''' save instead clears IsInitialised and refreshes the screen.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
#End Region

#Region "Constructors"
#End Region

#Region "Properties"
    ''' <summary>
    ''' Typed as Object so that members such as ActiveControl, GetNextControl and SelectNextControl
    ''' on the dialog form are resolved by late binding at runtime.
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

    Friend Shadows ReadOnly Property Fields As Fields
        Get
            ' Casts the base class field to this screen's Fields type; Shadows hides the base
            ' property so that callers here get the typed members.
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "Terminate Field"
#End Region

#Region "Interface Implementations"

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 340
        DialogHeight = 226
        ScreenName = "ExcelImport_ExchangeRate.Editor"
        ScreenTitle = "Import Annual Exchange Rates File"

        ' The Admin check comes before any component is created; on NoAccess the screen is refused
        ' and Initialise leaves without building fields or handlers.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin") = PermissionType.NoAccess Then
            AccessDenied($"User has Access Denied permission for Admin Security Group",
                              "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            ' Each component is created only when missing, so a repeated Initialise keeps the
            ' existing instances. Fields comes first because the others read it, and BusinessLogic
            ' must exist before Controller, whose constructor binds the button Click events to its
            ' methods.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            _customMethods.Initialise()

        Catch fileEx As ScreenDataException
            SetAbortAndClose(fileEx,, fileEx.ParameterText, fileEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        Me.Refresh()

        ' Making the Save button's control the AcceptButton lets Enter start the file selection,
        ' which is why its caption reads Select File.
        DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        Me.Fields.MainSaveButton.Caption = "Select File"
        Me.Fields.MainCancelButton.Caption = "Close"

        Me.DataBinder.SetControlInitialValues()
        ' Set only after the first Refresh, so that Refresh cleared the progress text and ran
        ' PostInitialise_Action; later calls skip both unless the binder is dirty.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Controls are rebound on first load, after a reset on save and whenever the binder
            ' reports changes; permissions and initial focus are reapplied on every call.
            If Not (IsInitialised) OrElse DataBinder.IsDirty Then
                DataBinder.RefreshControls()
            End If
            IsContentShowing = True

            If Not IsInitialised Then
                BusinessLogic.PostInitialise_Action()
            End If

            BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Load)

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch fileEx As Structures.ScreenDataException
            SetAbortAndClose(fileEx,, fileEx.ParameterText, fileEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike in Initialise, the critical error screen is shown here only when
            ' IsNotValidation is also True.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        'select first selectable control
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    'add support for 'GetNextControl' that is currently not supported by RalnoRo.WinForms.Base.BaseForm
    Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
        currentIndex += 1
        ' Each nested call adds one to currentIndex, so on the 51st call the search gives up with
        ' Nothing instead of looping through controls that never take a tab stop.
        If currentIndex > limit Then Return Nothing 'in case of endless recursive calls to this function
        Dim control As Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward) 'temp disabling option strict because Screen may not have 'GetNextControl'
        If control IsNot Nothing AndAlso control.TabStop = False Then
            Return GetNextControl(control, True, currentIndex, limit) 'recursively call this function to find control accepting input focus
        End If
        Return control
    End Function

    'add support for 'SelectNextControl' that is currently not supported by RalnoRo.WinForms.Base.BaseForm
    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
        'pass in Screen as first parameter
        Screen.SelectNextControl(currentControl, isForward, True, True, True) 'temp disabling option strict because Screen may not have 'SelectNextControl'
    End Sub

    'custom implementation that selects first control in tab order that can accept input focus
    Friend Sub SelectFirstControl()
        ' Passing the form itself as the start control begins at the top of the tab order; the
        ' flags restrict the search to tab stops, include nested containers and wrap around.
        Screen.SelectNextControl(Screen, True, True, True, True)
        If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

#End Region

End Class
End Namespace
