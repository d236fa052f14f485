' Sets up and drives the alimony-paid editor screen on top of the base configuration class.
' Initialise sets the dialog size and title, checks access, then creates the fields, custom
' methods, data binder, business logic, controller and view, passing each this instance so they
' all share its state. ShowScreen clears cached data with events suppressed and then calls
' Refresh, which reloads controls when needed and refreshes grids, permissions, state and focus.
' Errors in Initialise and Refresh are recorded through SetAbortAndClose and reported to the main
' form as a critical screen error.
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_AlimonyPaid.Editor
Public Class Configuration

    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each collaborator is created only while its field is Nothing, so calling Initialise again
    ''' reuses the existing instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
    Private _IsCloseOnSave As Boolean = False
    Private _IsResetOnSave As Boolean = False

#Region " PROPERTIES "

    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(value As TELRAREL.Common.Structures.ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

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

    ''' <summary>
    ''' Declared without a type, so it returns Object and the member calls made on Screen in this
    ''' class are resolved late-bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen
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

    ''' <summary>
    ''' Initialise stores a Fields instance in the base _fields, so this cast succeeds once
    ''' Initialise has run.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
        Get
            Return DirectCast(MyBase._fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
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

#Region " INITIALISE "

    ''' <summary>
    ''' Clearing IsInitialised and the abort flag first means a repeated Initialise starts from a
    ''' clean state.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        _SpawnParameters = CType(spawnParameters, SpawnParameters)

        MyBase.IsInitialised = False
        MyBase.ClearAbortAndClose()

        MyBase.DialogWidth = 820
        MyBase.DialogHeight = 525

        MyBase.ScreenName = "TaxReturn_AlimonyPaid.Editor"
        MyBase.ScreenTitle = "Alimony Paid"

        ' The check comes before anything is created, so on denial the method returns with the
        ' collaborators still unset.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            ' Order matters: Controller attaches handlers to members of Fields and BusinessLogic,
            ' so both must already exist when it is built.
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

            ' Runs only after every collaborator exists, so custom methods can reach any of them
            ' through this configuration.
            _customMethods.Initialise()

        Catch sde As TELRAREL.Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its parameter text and user message; any other
            ' exception passes Nothing for those.
            MyBase.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyPaid\TaxReturn_AlimonyPaid.Editor\Configuration.vb", "Initialise")
        Catch ex As Exception
            MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyPaid\TaxReturn_AlimonyPaid.Editor\Configuration.vb", "Initialise")
        Finally
            ' Finally also runs on success, but the main form is told only when an abort was
            ' actually flagged.
            If MyBase.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

#End Region

#Region " APPLY INITIAL PERMISSIONS "

    ''' <summary>
    ''' Each permissioned control is listed by hand, so a new control needing permissions must be
    ''' added here as well.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .AlimonyPaidYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .AlimonyPaidYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_AddTaxAlimony_PaidButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region " SHOW SCREEN "

    Public Overrides Sub ShowScreen()

        ' Suppress events if any. This is most important when resetting the screen. 
        ' When the events are ran and fired incorrectly, we could get unhandled errors.
        WFSV.IsSuppressEvents = True

        ' Get rid of screen data in memory
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.AlimonyPaidYNAnswerIDComboBox_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing

        ' Clear grid information so the BindingSource datasource can be refreshed
        Me.Fields.Grid.Clear()

        ' Suppression ends before Refresh, so value changes during refresh and initial-value setup
        ' raise their events normally.
        WFSV.IsSuppressEvents = False

        ' Refresh screen to load with the right information
        Refresh()

        ' Default the accept button to the save button
        Screen.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        Me.DataBinder.SetControlInitialValues()

        Me.IsCloseOnSave = False

        ' Set last, so the Refresh call above always reloads controls on a show, because the flag
        ' is still False at that point.
        MyBase.IsInitialised = True

    End Sub

#End Region

#Region " REFRESH "

    Public Overrides Sub Refresh()

        Try

            ' Controls reload when the screen is not yet initialised, the binder is dirty, or
            ' screen data is invalid; a later Refresh with a clean binder and valid data skips the
            ' reload but still refreshes grids and state.
            If (Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid()) Then
                _dataBinder.RefreshControls()
            End If

            MyBase.IsContentShowing = True

            If MyBase.IsContentShowing Then

                _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

            End If

            ' Stops before permissions and state are refreshed if the grid refresh flagged an
            ' abort; the Finally block still runs.
            If MyBase.IsAbortAndClose Then Exit Sub

            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

            _businessLogic.RefreshState()

            SelectInitialControl()

            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

        Catch sde As TELRAREL.Common.Structures.ScreenDataException
            MyBase.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyPaid\TaxReturn_AlimonyPaid.Editor\Configuration.vb", "Refresh")
        Catch ex As Exception
            MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_AlimonyPaid\TaxReturn_AlimonyPaid.Editor\Configuration.vb", "Refresh")
        Finally
            ' Unlike Initialise, the critical error is raised only when IsNotValidation is also
            ' set.
            If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

#End Region

#Region " GET SCREEN VIEW "

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen()

    End Function

#End Region

#Region " KEY DOWN "

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

#End Region

#Region " SELECT INITIAL CONTROL "

    ''' <summary>
    ''' Uses the base InitialControl when one is set; otherwise falls back to the first tab-stop
    ''' control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If MyBase.InitialControl IsNot Nothing Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()
        Else
            Me.SelectFirstControl()
        End If

    End Sub

#End Region

#Region " GET NEXT CONTROL "

    ''' <summary>
    ''' Walks the tab order skipping controls whose TabStop is False; each skip recurses with
    ''' currentIndex one higher, so with the default limit of 50 the 51st call returns Nothing
    ''' instead of looping forever. Also returns Nothing when the screen has no further control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
            Return Me.GetNextControl(ctl, True, currentIndex, limit)
        End If

        Return ctl

    End Function

#End Region

#Region " SELECT NEXT CONTROL "

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)

        ' The three True arguments restrict the search to tab stops, include nested controls and
        ' wrap around at the end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab-stop control.
        Screen.SelectNextControl(Screen, True, True, True, True)

        ' A NonMaskedTextBox that receives focus has its selection reset.
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class
End Namespace
