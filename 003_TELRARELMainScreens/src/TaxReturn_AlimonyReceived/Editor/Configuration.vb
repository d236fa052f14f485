' Sets up and drives one editor dialog for received alimony. Initialise checks the "TDO
' Submissions" permission, then builds the field, custom-method, binder, business-logic,
' controller and view helpers, each handed this configuration so they can reach each other.
' ShowScreen clears cached data and the grid, then calls Refresh, which reloads controls when
' needed and then refreshes grids, permissions, state and focus. In Initialise and Refresh, any
' exception is turned into the abort-and-close state and reported to the main form.
Option Explicit On

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.Structures

Namespace TaxReturn_AlimonyReceived.Editor
Partial Public Class Configuration
Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        ' The cast runs before the Try, so a parameter object of another type raises an error here
        ' instead of being turned into abort-and-close.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Keeping this false makes the next Refresh reload the controls whatever the dirty and
        ' valid flags say.
        IsInitialised = False

        ' Clears any earlier abort so the Finally block below reacts only to failures from this
        ' run.
        ClearAbortAndClose()
        DialogWidth = 720
        DialogHeight = 531
        ScreenName = "TaxReturn_AlimonyReceived.Editor"
        ScreenTitle = "Alimony Received"

        ' On denial the method exits before any helper is built, so no screen objects exist for
        ' this call.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try
            ' Each helper is built only when missing, so a repeated Initialise reuses the existing
            ' instances and whatever state they hold.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            _customMethods.Initialise()
        Catch ex As ScreenDataException
            ' Only ScreenDataException supplies its parameter text and user-facing message; any
            ' other exception passes just the exception itself.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .AlimonyReceivedYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_AddTaxAlimony_ReceivedButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed so that clearing the cached items and the grid does not trigger
        ' handlers on half-reset data.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.AlimonyReceivedYNAnswerIDComboBox_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing

        Me.Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still false here, so this Refresh always runs RefreshControls.
        Refresh()
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        ' Runs after Refresh so it works on controls that have already been filled.
        DataBinder.SetControlInitialValues()
        IsCloseOnSave = False
        ' Set last, so later Refresh calls reload controls only when the binder is dirty or
        ' SCREENDATA is invalid.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Example: after ShowScreen with a clean binder and valid data, the control reload is
            ' skipped, but grids, permissions and state below are still refreshed.
            If (Not IsInitialised) OrElse (_dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True
            If IsContentShowing Then
                _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If
            ' A grid refresh can put the screen into abort-and-close, and then permissions and
            ' state are not applied.
            If IsAbortAndClose Then Exit Sub

            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Edit, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Unlike Initialise, a failure is only reported as critical when IsNotValidation is
            ' also true.
            If IsAbortAndClose AndAlso IsNotValidation Then
                My.Forms.MainForm.ScreenCriticalError(Me)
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
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

#Region " Screen Methods "
#Region " Internal "
    ''' <summary>
    ''' Steps through controls recursively and skips any without TabStop. currentIndex counts the
    ''' steps; with the default limit of 50, the 51st step returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If

        'Get the next control to be selected
        Dim ctl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

        'make sure we can select it
        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
            ' Recursion stops at the first tab-stop control, when no further control is returned,
            ' or when the limit is reached.
            Return GetNextControl(currentControl:=ctl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
        End If

        Return ctl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself with wrap on selects the first tab-stop control in tab
        ' order.
        Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If (TypeOf (Me.Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox) Then
            CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub
#End Region
#End Region

#Region " Properties "
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = False
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so calls made through Screen, such as GetNextControl and ActiveControl, are
    ''' resolved late at run time, which this file allows because it does not set Option Strict.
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
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Decides by the active control's Name alone, so any control named "CancelButton"
            ' counts.
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region

End Class
End Namespace
