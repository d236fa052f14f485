' Sets up and drives the non-US partnership editor dialog on top of the base WinForms
' configuration. Initialise checks the user's permission for the TDO_SUBMISSIONS security group,
' then creates each missing collaborator (fields, data binder, business logic, controller and
' view), passing itself so they all share this object. ShowScreen clears the combo cache items
' with events suppressed, then runs Refresh, sets the save button as accept button and sets
' initial values; only then does it mark the screen initialised. Refresh reloads controls when
' needed, recomputes button and state permissions, and places focus. Failures in Initialise and
' Refresh set the abort flag and lead to a critical screen error.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.State
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums

Namespace TaxReturn_NonUSPartnership.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Variables "

    ''' <summary>
    ''' Collaborators built by Initialise, each given this configuration so they reach one another
    ''' through it.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region " Properties "

    ''' <summary>
    ''' Cast from the ISpawnParameters handed to Initialise; the save handler writes TaxReturnID
    ''' back here before refreshing.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' With these defaults, a successful save sets DialogResult OK and does not refresh;
    ''' MainSaveButton_Click handles the other combinations.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True

    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so calls such as ActiveControl, GetNextControl and SelectNextControl on it
    ''' are late-bound against the dialog form at run time.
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
            Return _fields
        End Get

    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean

        Get
            ' True only when the focused control's Name is exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get

    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' The abort flag, size and titles are reset on every call, but collaborators are created only
    ''' while still Nothing, so a repeat call keeps the existing objects.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 371
        ScreenName = "TaxReturn_NonUSPartnership.Editor"
        ScreenTitle = "Non-US Partnerships"

        'This check is made at the highest level to ensure other security groups can access the screen
        If WFSV.CurrentUser.SecurityContext.GetPermissionType(Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS) = PermissionType.None Then
            ' Returning here leaves the collaborators uncreated.
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS))
            Return
        End If

        Try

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

        Catch ex As ScreenDataException

            SetAbortAndClose(ex,
                             ex.Message,
                             ex.ParameterText,
                             ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            'Critical initialisation failure
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Applies the current permission settings of both editors, their labels and the save button to
    ''' the controls; the cancel button is not touched here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .NonUSPartnershipNotesTextBox.ControlPermissions.ApplyPermissionType()
            .NonUSPartnershipNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NonUSPartnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .NonUSPartnershipYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        'Initialise combos
        WFSV.IsSuppressEvents = True
        ' Events are suppressed only while the two cache items are cleared and turned back on
        ' before Refresh, so control events during the refresh run normally.
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.NonUSPartnershipYNAnswerIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()

        'Set Accept button
        DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        'Set initial values
        Me.DataBinder.SetControlInitialValues()

        ' IsInitialised is still False from Initialise during the Refresh above, so the first
        ' showing always reloads the controls.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            'Refresh controls (if required)
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not (SCREENDATA.IsValid()) Then
                ' Controls reload when the screen is not initialised, the binder is dirty, or
                ' SCREENDATA reports invalid. For example, a clean, valid, initialised screen
                ' skips the reload but still recomputes permissions and focus.
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            ' Main_RefreshControlPermissions only sets the modal permission; the RefreshState call
            ' after it applies the permissions, so the save button gets both settings in one step.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Undefined)

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException

            SetAbortAndClose(ex,
                             ex.Message,
                             ex.ParameterText,
                             ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            'Critical load failure
            If IsAbortAndClose AndAlso IsNotValidation Then
                ' Here the critical error is reported only when IsNotValidation is also true.
                MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        ' Every key is forwarded; BusinessLogic.KeyDown ignores keys it does not handle.
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        '========================================================================================================================================================
        'Check if there is an initial control defined, if so then set the focus on that control. The InitialControl is set during a refresh
        'This is so forms can select specific controls after a complete refresh of data.
        'Typically the control is set (after a save) if there are process constraints after a save. See "CloseOnSave" for example.
        '========================================================================================================================================================
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select() 'Highlights the control for validation problems
        Else
            SelectFirstControl()
        End If
        '========================================================================================================================================================

    End Sub

    ''' <summary>
    ''' Steps through the form's control order from currentControl and recurses past controls whose
    ''' TabStop is False, returning the first tab-stop control or Nothing. currentIndex counts steps
    ''' and limit caps them; with the defaults, the 51st step returns Nothing, which ends a loop of
    ''' non-tab-stop controls.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then

            Return GetNextControl(ctl, isForward, currentIndex, limit)

        Else

            Return ctl

        End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' Wrap is on, so moving forward from the last tab stop returns to the first, and backward
        ' from the first goes to the last; nested controls count.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()

        'Use SelectNextControl to select the first control
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        'For example: Select all the text in the focused text box
        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class
End Namespace
