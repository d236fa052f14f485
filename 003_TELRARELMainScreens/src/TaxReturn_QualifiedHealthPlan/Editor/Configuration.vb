' Configures the Qualified Health Plan editor dialog. It sets the size and titles, checks access,
' creates the Fields, DataBinder, BusinessLogic, Controller and View once each, and drives screen
' refresh and focus. ShowScreen clears cached combo items while events are suppressed, then calls
' Refresh, which rebinds controls when needed, recomputes button permissions and state through
' BusinessLogic, and selects the initial control. BusinessLogic calls back here for fields, the
' data binder, focus movement and abort handling, so Initialise must run first. Key presses are
' forwarded to BusinessLogic.KeyDown.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports TELRAREL.Main.Screens.TaxReturn.Editor

Namespace TaxReturn_QualifiedHealthPlan.Editor
Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' By default a successful save closes the dialog with OK rather than refreshing it in place.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Because the property is typed as Object, ActiveControl, GetNextControl and SelectNextControl
    ''' on it are bound late, at run time.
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
            Return CType(Me._fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' The result is True only when the active control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property


#Region " --- METHODS: PUBLIC --- "

    ''' <summary>
    ''' IsInitialised and the abort state are reset before the access check. A Denied permission for
    ''' TDO Submissions calls AccessDenied and exits before any part is created.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)


        Me.SpawnParameters = spawnParameters

        Me.IsInitialised = False

        Me.ClearAbortAndClose()

        Me.DialogWidth = 420
        Me.DialogHeight = 255

        ScreenName = "TaxReturn_QualifiedHealthPlan.Editor"
        ScreenTitle = "US Qualified Health Plan"

        ' Check User's access to this Screen
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.Denied Then
            Me.AccessDenied($"User has Access Denied permission for TDO Submissions Security Group",
                        "You do not have permission to access to this screen",
                        NameOf(Initialise))
            Exit Sub
        End If

        Try

            ' The parts are created in this order, each only when still Nothing, so a repeated
            ' Initialise reuses the existing instances.
            If Me._fields Is Nothing Then Me._fields = New Fields(Me)
            If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
            If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
            If Me._controller Is Nothing Then Me._controller = New Controller(Me)
            If Me._view Is Nothing Then Me._view = New View(Me)


        Catch se As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

        Catch ex As Exception
            Me.SetAbortAndClose(ex)

        Finally
            If Me.IsAbortAndClose Then : MainForm.ScreenCriticalError(Me) : End If

        End Try

    End Sub

    ''' <summary>
    ''' The permissions for both combo boxes, their labels and Save are applied here, and Cancel is
    ''' not included.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .QualifiedHealthPlanYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .QualifiedHealthPlanYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region


#Region " --- METHODS: PRIVATE --- "

    Public Overrides Sub ShowScreen()

        ' Event suppression covers only the clearing of cached items and is switched off before
        ' Refresh, so handlers run normally after that point.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM = Nothing
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False at this point, so Refresh always rebinds the controls. The
        ' flag is set True only after SetControlInitialValues.
        Me.Refresh()
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        Me.DataBinder.SetControlInitialValues()
        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            ' The controls are rebound when the screen is not initialised, has unsaved changes, or
            ' SCREENDATA is invalid. Otherwise the current control values are kept.
            If Not Me.IsInitialised OrElse
               _dataBinder.IsDirty OrElse
               Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ScreenShow)

            _businessLogic.RefreshState()

            SelectInitialControl()

            ' Mark this screen that requires a refresh of the Menu Item Counts
            If IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch se As Common.Structures.ScreenDataException
            Me.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

        Catch ex As Exception
            Me.SetAbortAndClose(ex)

        Finally
            ' Unlike the BusinessLogic handlers, the critical error is reported here only when
            ' IsNotValidation is also True.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then : MainForm.ScreenCriticalError(Me) : End If

        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        ' if you need to supress the default you need to pass the reference not the value

        Me._businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()

        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstControl()
        End If

    End Sub


    ''' <summary>
    ''' The method recurses past controls whose TabStop is False. The recursive call always searches
    ''' forward, and after 50 steps it returns Nothing: the index becomes 1 on the first call, and
    ''' the 51st call exceeds the limit.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean,
                               Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

        If nextControl IsNot Nothing AndAlso
       Not nextControl.TabStop Then
            Return GetNextControl(nextControl, True, currentIndex, limit)
        End If

        Return nextControl

    End Function

    ''' <summary>
    ''' The focus moves only among tab-stop controls, includes nested controls and wraps around, so
    ''' F7 and F8 cycle through the screen.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab-stop control. A NonMaskedTextBox
        ' that receives focus then has its selection reset.
        Screen.SelectNextControl(Screen, True, True, True, True)

        If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region


End Class
End Namespace
