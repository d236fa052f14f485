Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_IRSConsent1.Editor

    ''' <summary>
    ''' Owns the screen's parts (fields, binder, logic, controller, view) and the flags they share.
    ''' Each part receives this instance in its constructor.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Public Shadows Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' By default a successful save closes the dialog rather than refreshing it.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl on it are bound
        ''' at run time and fail only when called.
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
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only for a control whose Name is exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#Region " Ctor"

        Public Sub New()
            MyBase.New
        End Sub

#End Region

#Region " Initialise "

        ''' <summary>
        ''' Initialise a parameter class to use to interface with each other class that will populate the Cathode Ray Tube (CRT) or screen. 
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' The cast throws if the caller passes another ISpawnParameters type. Code reading
            ' SpawnParameters through the base type gets the base property, not this one.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters) ' shadows property above
            ' Set initialised flag to false at start of routine to know if calling Initialise again
            IsInitialised = False
            ClearAbortAndClose()
            Const defaultScreenHeight As Integer = 313
            Const defaultScreenWidth As Integer = 270
            Const screenWidth As Integer = defaultScreenWidth
            Const screenHeight As Integer = defaultScreenHeight
            DialogWidth = screenWidth
            DialogHeight = screenHeight
            ScreenName = "TaxReturn_IRSConsent1.Editor"
            ScreenTitle = "IRS Consent 1"
            ' The security check comes before any part is built. On denial Initialise returns
            ' without creating or replacing parts.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
                Return
            End If
            Try
                ' Parts are built only when missing, so calling Initialise again keeps the
                ' existing instances and their state. Fields is built before the others.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch sde As Common.Structures.ScreenDataException
                SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Set permissions both from initial (code) and from configuration (DB) 
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            ' The date-time box and the labels get permissions only here; RefreshState never
            ' touches them.
            With Fields
                .IRSConsent1DateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent1DateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IRSConsent1FirstNameTextBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent1FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IRSConsent1LastNameTextBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent1LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IRSConsent1YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent1YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Initialisation called when only commands that cause focus to change 
        ''' </summary>
        Public Overrides Sub ShowScreen()
            ' If Initialise ran first, IsInitialised is still False here, so Refresh rebuilds the
            ' controls. IsInitialised becomes True only at the end. Events are suppressed only
            ' while the cached items are cleared.
            WFSV.IsSuppressEvents = True
            ' Initialise SCREENDATA Properties so no stale data
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.IRSConsent1YNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            ' Refresh Screen
            Refresh()
            ' Set Control Properties
            CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            ' Set initial values for list controls
            DataBinder.SetControlInitialValues()
            ' Initialise is now completed
            IsInitialised = True
        End Sub

#End Region

#Region " Refresh "

        ''' <summary>
        ''' Bind may be called, data will be read from the ViewDataItem and applied to the UserInterface. 
        ''' This is how a UserInterface is “populated” before it is shown to the user. 
        ''' </summary>
        Public Overrides Sub Refresh()
            ' Controls are rebuilt only when not initialised, dirty, or SCREENDATA is invalid;
            ' otherwise the values on screen stay. Button permissions are refreshed before
            ' RefreshState applies the locks. The critical error is shown only when
            ' IsNotValidation is also set.
            Try
                ' Rebuild the unbound screen properties (columns) if populate or populate/edit
                ' Need special condition code in some cases so there is no loop
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    ' Refresh Screen Properties
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                ' Refresh Toolstrip Button Permissions
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
                ' Refresh the State. All canApply... methods will have true/false state values
                _businessLogic.RefreshState()
                ' Select Initial Control
                SelectInitialControl()
                ' Refresh menu item counts
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch sde As Common.Structures.ScreenDataException
                SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

#End Region

#Region " GetScreenView "

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

#End Region

#Region " Keydown "

        ''' <summary>
        ''' process any keydown events in the change(edit) screen
        ''' </summary>
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region " Control Navigation Methods "

        ''' <summary>
        ''' Select the next control after the current control in the active screen
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            ' The initial control is used when set; otherwise the first tab stop is selected.
            If InitialControl IsNot Nothing Then
                ' SETTING THE INITIAL CONTROL IS SAFER SINCE A TriggerEvent COULD ALTER THE TAB STOP PROPERTY.
                InitialControl.Focus()
                InitialControl.Select()
            Else
                ' IF InitialControl IS NOT SET, SELECT THE FIRST CONTROL OF THE SCREEN.
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Calls GetNextControl for the screen to reliably find the new next control
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0,
                                       Optional ByVal limit As Integer = 50) As Control
            ' FINDS THE NEXT CONTROL STARTING AT currentControl, SKIPPING CONTROLS THAT ARE NOT TAB STOPS.
            Dim newIndex As Integer = currentIndex + 1
            ' Non-tab-stop controls are skipped by recursion, one level per control. Starting from
            ' currentIndex 0 with limit 50, the call after 50 skipped controls in a row returns
            ' Nothing. Nothing also comes back when the screen has no next control.
            If newIndex > limit Then Return Nothing ' terminate loop
            Dim newControl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
            If (Not newControl Is Nothing) AndAlso Not newControl.TabStop Then
                Return GetNextControl(newControl, True, newIndex, limit)
            Else
                Return newControl
            End If
        End Function

        ''' <summary>
        ''' Selects the control after the currentControl depending on the boolean specified by the isForward parameter
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' wrap makes F7 and F8 cycle from the last control back to the first and the reverse.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Finds the first TabStop child control of the screen
        ''' </summary>
        Friend Sub SelectFirstControl()
            ' FIRST CONTROL WILL ALSO FIRE TriggerEvents
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' This runs after the first tab stop is selected, so ResetSelection acts on the
            ' control that just became active.
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                Dim ctrl As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox = CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                ctrl.ResetSelection()
            End If
        End Sub

#End Region

    End Class

End Namespace
