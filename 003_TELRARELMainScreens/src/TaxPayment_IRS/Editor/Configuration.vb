' Runs an editor dialog for one IRS tax payment entry and builds the objects that serve it.
' Initialise first checks the user's permission on the "TDO Submissions" security group, then
' creates the fields, custom methods, data binder, business logic, controller and view, passing
' each one this object so they all share its state. The order matters: the controller reads Fields
' and BusinessLogic to attach its handlers, so both must exist before it is built. ShowScreen
' clears cached items, calls Refresh, sets the initial control values and only then marks the
' screen initialised. Errors in Initialise or Refresh set the abort-and-close state and report a
' critical error to the main form.
Option Infer Off
Option Explicit On

Imports System.Drawing
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxPayment_IRS.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As ICustomMethodResult
        Private _IsCloseOnSave As Boolean = True
        Private _IsResetOnSave As Boolean = False

#Region "Public Properties"

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

#End Region
#Region "Friend Properties"

        Friend Property CustomMethodResult As ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property

        Friend Property IsCloseOnSave() As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property

        Friend Property IsResetOnSave() As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(value As Boolean)
                _IsResetOnSave = value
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

        Friend ReadOnly Property Fields As Fields
            Get
                ' The base class stores _fields, and Initialise assigns it. Before Initialise has
                ' run, this cast returns Nothing.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Screen is typed Object, and this file does not turn Option Strict on, so
                ' ActiveControl and Name are resolved by late binding at run time.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region
#Region "Public Methods"

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' The cast runs before the Try block. An ISpawnParameters of any other class raises
            ' InvalidCastException here, and neither handler below catches it.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' Clearing the initialised flag and any earlier abort state makes the next Refresh
            ' take its first-time path again, which reloads the controls and runs PostInitialise.
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 420
            DialogHeight = 313
            ScreenName = "TaxPayment_IRS.Editor"
            ScreenTitle = "IRS Tax Payment"
            ' The permission check runs before any helper object is created. On access denied, the
            ' method returns and leaves all of them Nothing.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
                Return
            End If
            Try
                ' Each object is built only while it is still Nothing, so a repeated Initialise
                ' reuses the existing instances. In particular, the Controller is not rebuilt, so
                ' its event handlers are not attached a second time.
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
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If
                If _view Is Nothing Then
                    _view = New View(Me)
                End If
                ' Custom initialisation runs last, once every helper object exists.
                _customMethods.Initialise()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' The Finally block runs on success and on failure alike, but reports a critical
                ' error only when an abort was recorded.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .PaymentBasisTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .PaymentBasisTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
                .TaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TaxDateDatePicker.ControlPermissions.ApplyPermissionType()
                .TaxDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' The three cached items are cleared while WFSV.IsSuppressEvents is set. The flag is
            ' cleared again before Refresh runs.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            ' As the dialog's AcceptButton, the save button is clicked when the user presses
            ' Enter.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            _dataBinder.SetControlInitialValues
            ' IsInitialised is set only after the first Refresh, so that call is the one that
            ' reloads the controls and runs PostInitialise.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded on the first show, when the binder is dirty, or when
                ' SCREENDATA is invalid. For example, a later Refresh with a clean binder and
                ' valid data skips RefreshControls but still reapplies permissions and state.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                If Not IsInitialised Then
                    ' PostInitialise runs only before initialisation completes. A validation
                    ' message is shown to the user and the dialog closes, returning before
                    ' permissions are applied. Any other message is thrown and caught below, which
                    ' sets the abort state.
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                            ValidateAndClose()
                            Return
                        Else
                            Throw New ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Screen_Refresh)
                _businessLogic.RefreshState()
                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, this block raises a critical error only when the abort state
                ' is set and IsNotValidation also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' The preset InitialControl gets focus when there is one. Otherwise, the first tab
            ' stop on the form is selected.
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' The method walks the tab order and skips controls whose TabStop is False. currentIndex
        ''' counts recursive calls, and the k-th call sees index k, so with the default limit of 50
        ''' the 51st call returns Nothing. It also returns Nothing when the form reports no further
        ''' control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim returnControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If (Not returnControl Is Nothing) AndAlso (Not returnControl.TabStop) Then
                Return GetNextControl(returnControl, isForward, currentIndex, limit)
            Else
                Return returnControl
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' With wrap set, moving forward from the last tab stop continues at the first one.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop. If that control is a
            ' NonMaskedTextBox, its text selection is then reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class

End Namespace
