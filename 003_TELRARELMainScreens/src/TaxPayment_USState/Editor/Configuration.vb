' Runs the editor dialog for a US state tax payment or refund record. Initialise sets the dialog
' size and names, checks the user's permission for the TDO Submissions group, and builds the
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers, each given this
' object so they share it as their hub. ShowScreen clears cached screen data, calls Refresh, makes
' Save the Enter-key button and sets initial values before marking the screen initialised. Refresh
' reloads controls when needed, runs post-initialise custom logic on the first show, and then
' recomputes permissions and state. In both Initialise and Refresh, a failure sets abort-and-close
' and reports a critical error to the main form.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxPayment_USState.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Properties"

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Private Fields"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region

#Region "Object Properties"

    ''' <summary>
    ''' Returns the dialog form, and the focus and tab-order helpers at the end of this class work
    ''' through it.
    ''' </summary>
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
    ''' True only when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "Base Overrides"


    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        ' Resetting to False makes the Refresh that ShowScreen calls later count as a first show,
        ' so it reloads controls and runs PostInitialise.
        IsInitialised = False

        ' Clears any abort flag left from an earlier run, so the Finally block below reacts only
        ' to failures in this call.
        ClearAbortAndClose()

        DialogWidth = 420
        DialogHeight = 371

        ScreenName = "TaxPayment_USState.Editor"
        ScreenTitle = "US State Tax Payment or Refund"

        ' The permission check runs before any helper is built, and on Access Denied the early
        ' return leaves the helpers unbuilt.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
            Return
        End If

        Try
            ' The Is Nothing guards keep existing helpers if Initialise runs again, so the
            ' Controller constructor does not attach its event handlers a second time.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

            ' The order matters because the Controller constructor reads Fields and BusinessLogic,
            ' so both must exist before the Controller is built.
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' Custom initialisation runs only after every helper exists.
            _customMethods.Initialise()
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub


    ''' <summary>
    ''' Applies permissions to each input and its label and to the Save and Delete buttons. The
    ''' Cancel button is not included.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .PaymentBasisTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .PaymentBasisTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
            .TaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxDateDatePicker.ControlPermissions.ApplyPermissionType()
            .TaxDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .TaxPaymentTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .TaxPaymentTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .USStateIDComboBox.ControlPermissions.ApplyPermissionType()
            .USStateIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub


    Public Overrides Sub ShowScreen()
        ' The global suppress flag is set while the cache items are cleared, so handlers that
        ' check it ignore these resets.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.USStateIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        Refresh()

        ' As the form's AcceptButton, the Save button is clicked when the user presses Enter in
        ' the dialog.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        _dataBinder.SetControlInitialValues()

        ' This is set only at the end, so the Refresh call above ran its first-show branch.
        IsInitialised = True
    End Sub


    Public Overrides Sub Refresh()
        Try
            ' Controls are reloaded on the first show, when the binder is dirty, or when
            ' SCREENDATA is invalid. Otherwise the values already in the controls are kept.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
            IsContentShowing = True

            If Not IsInitialised Then
                CustomMethodResult = _customMethods.PostInitialise()
                ' If PostInitialise returns a message, a validation message is shown in an OK box
                ' and the screen closes through ValidateAndClose, returning before permissions and
                ' state are refreshed. Any other message is thrown as a ScreenDataException and
                ' aborts the screen in the catch below.
                If CustomMethodResult.HasMessage Then
                    If CustomMethodResult.IsValidation Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                        ValidateAndClose()
                        Return
                    Else
                        Throw New TELRAREL.Common.Structures.ScreenDataException(CustomMethodResult)
                    End If
                End If
            End If

            _businessLogic.Main_RefreshControlPermissions()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' A critical error is reported only when the abort flag is set and IsNotValidation
            ' holds.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub


    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function


    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub


    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Walks the form's tab order recursively and skips controls whose TabStop is False. Each call
    ''' adds 1 to currentIndex, so with the default limit of 50 the 51st call returns Nothing, which
    ''' bounds the search when no control in reach has a tab stop.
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
        ' Moves focus to the next control in the given direction, counting only tab-stop controls,
        ' including nested ones, and wrapping at the end of the order.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself, this selects the first tab-stop control in tab order. A
        ' NonMaskedTextBox that receives focus then has its text selection reset.
        Screen.SelectNextControl(Screen, True, True, True, True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

End Class
End Namespace
