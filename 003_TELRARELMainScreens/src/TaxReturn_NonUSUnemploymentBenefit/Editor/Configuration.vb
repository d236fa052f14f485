' Sets up and runs the editor screen for non-US payments or benefits. Initialise checks the user's
' permission, then creates the screen's collaborators, each of which gets this object. ShowScreen
' clears cached screen data and the grid, refreshes, and sets initial control values. Refresh
' re-reads controls only when needed, reloads the main-tab grids, reapplies permissions and state,
' and moves focus. Failures in Initialise or Refresh go through SetAbortAndClose and are then
' reported to the main form as a critical screen error. The other members rely on the objects
' Initialise creates, so it must run first.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_NonUSUnemploymentBenefit.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#Region "Constructors"

    Public Sub New()
        ' Both flags start False, and ShowScreen sets IsCloseOnSave back to False each time the
        ' screen is shown.
        IsCloseOnSave = False
        IsResetOnSave = False
    End Sub

#End Region

#Region "Properties"

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean

    Friend Property IsResetOnSave As Boolean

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
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' This compares the control's name as text, so it only works while the cancel control's Name
    ''' stays exactly "CancelButton".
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

#Region "Methods"

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        ' Clearing the initialised and abort state first means a repeated Initialise starts from a
        ' reset state.
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 525
        ScreenName = "TaxReturn_NonUSUnemploymentBenefit.Editor"
        ScreenTitle = "Non-US Payments or Benefits"

        ' When access is denied, the method reports it and returns before creating any
        ' collaborator, so Fields, BusinessLogic and the rest stay unset.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
            Return
        End If

        Try
            ' Each object is created only if it is missing, so calling Initialise again reuses the
            ' existing instances. Fields and BusinessLogic must exist before Controller, because
            ' Controller's constructor attaches their events and handlers.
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
            _customMethods.Initialise()
        Catch ex As ScreenDataException
            ' A ScreenDataException supplies its own message, parameter text and user message.
            ' Other exceptions pass Nothing for these.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\Configuration.vb", "Initialise")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\Configuration.vb", "Initialise")
        Finally
            ' The critical error is raised whenever either catch has set the abort flag, or when
            ' the flag was already set inside the Try.
            If IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .NonUSUnemploymentBenefitYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_AddTaxUnemploymentBenefitButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed only while the cached items and grid are cleared. Suppression is
        ' lifted before Refresh so that refreshing can raise events normally.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.NonUSUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False
        Refresh()
        ' Pressing Enter on the form triggers the save button.
        DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        DataBinder.SetControlInitialValues()
        IsCloseOnSave = False
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Controls are reloaded from data only on the first show, when there are unsaved
            ' edits, or when the screen data is invalid. Otherwise the current control values are
            ' kept.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            ' IsContentShowing was set True just above, so the grid refresh always runs at this
            ' point.
            If IsContentShowing Then
                _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If

            ' If the grid refresh set the abort flag, the method skips the permissions, state and
            ' focus steps.
            If IsAbortAndClose Then
                Return
            End If

            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\Configuration.vb", "Refresh")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\Configuration.vb", "Refresh")
        Finally
            ' Unlike Initialise, the main form is told of the error only when IsNotValidation is
            ' also true.
            If IsAbortAndClose AndAlso IsNotValidation Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' An assigned InitialControl takes priority. Otherwise focus goes to the first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' This recursively skips controls whose TabStop is False, with currentIndex counting the
    ''' steps. With the default limit of 50, if 50 controls in a row are skipped, the 51st call
    ''' returns Nothing. It also returns Nothing when the form has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        Dim result As Control
        currentIndex += 1

        If currentIndex > limit Then
            result = Nothing
        Else
            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                result = GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                result = nextControl
            End If
        End If

        Return result
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself, with wrap on, selects the first tab-stop control.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If
    End Sub

#End Region

End Class
End Namespace
