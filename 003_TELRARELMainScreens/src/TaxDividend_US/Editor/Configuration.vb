' Runs the US dividend income editor dialog and owns the objects that make it up. Initialise
' checks the TDO Submissions permission, then builds Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View, each handed this configuration so they reach one another
' through it. ShowScreen clears the cached screen data and calls Refresh while IsInitialised is
' still False, so the first Refresh reloads every control and runs PostInitialise. Later Refresh
' calls reload only when DataBinder is dirty or SCREENDATA is invalid, then always recompute
' permissions, state and focus. Failures in Initialise and Refresh go through SetAbortAndClose and
' can raise MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Enums
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports TELRAREL.Main.Screens.TaxDividend_US.Editor
Imports Control = System.Windows.Forms.Control

Namespace TaxDividend_US.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "... Properties    ..."

    ''' <summary>
    ''' Filled only in Initialise, and only when still Nothing, so a repeated Initialise keeps the
    ''' same instances and the handlers already attached to them.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As Structures.ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean = True

    Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "... Public Properties  ..."

    ''' <summary>
    ''' Typed as Object, so calls made through it, such as ActiveControl, GetNextControl and
    ''' SelectNextControl, are bound at run time against the dialog form.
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

    ''' <summary>
    ''' True only when the focused control's Name is exactly "CancelButton", so it depends on how
    ''' that button is named.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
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

#Region "... Public Methods     ..."

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Clears the initialised flag and any earlier abort state, so ShowScreen and Refresh treat
        ' the next show as a first load.
        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 420
        DialogHeight = 313

        ScreenName = "TaxDividend_US.Editor"
        ScreenTitle = "US Dividend Income"

        ' The permission check comes before anything is built, so a denied user leaves with no
        ' collaborators created.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            MyBase.AccessDenied("User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try

            ' Order matters: the Controller constructor hooks events on Fields controls to
            ' BusinessLogic handlers, so both must exist before it is built.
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

            ' Runs only after every collaborator exists, so it may use any of them through this
            ' configuration.
            _customMethods.Initialise()

        Catch ex As Structures.ScreenDataException

            ' The screen exception's parameter text and user message are passed on, unlike the
            ' general catch below.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' Runs on both catch paths, so any abort during setup is reported as a critical screen
            ' error.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try


    End Sub

    ''' <summary>
    ''' Applies permissions to each editable control, its label, and the save and delete buttons;
    ''' the cancel button is not included.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .DividendAmtTextBox.ControlPermissions.ApplyPermissionType()
            .DividendAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PayerNameTextBox.ControlPermissions.ApplyPermissionType()
            .PayerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
            .TaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' The cached record and combo list are cleared with WFSV.IsSuppressEvents set, so the
        ' Refresh below loads them again.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so Refresh takes its first-load branch; it is set
        ' True only after Refresh returns.
        Me.Refresh()

        ' Pressing Enter in the dialog clicks the save button.
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        Me.DataBinder.SetControlInitialValues()

        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            ' Controls reload on first show, when the binder is dirty, or when SCREENDATA is not
            ' valid; otherwise the values on screen are kept.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            'Refresh Validation
            If Not IsInitialised Then
                ' A message marked as validation is shown and the screen closes; any other message
                ' becomes a ScreenDataException and goes to the catch below.
                CustomMethodResult = _customMethods.PostInitialise()
                If CustomMethodResult.HasMessage Then
                    If CustomMethodResult.IsValidation Then
                        MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                        ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New Structures.ScreenDataException(CustomMethodResult)
                    End If
                End If
            End If

            ' Permissions and state are recomputed on every Refresh, even when the controls were
            ' not reloaded.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.FormRefresh, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As Structures.ScreenDataException

            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' The critical error is raised only when aborting and IsNotValidation holds, unlike
            ' the Finally in Initialise.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstControl()
        End If

    End Sub

#End Region

#Region "... Friend Methods     ..."

    ''' <summary>
    ''' Steps through the tab order with the form's GetNextControl and steps past controls whose
    ''' TabStop is False by recursion; currentIndex counts the steps, so with the default limit of
    ''' 50 the 51st step returns Nothing, as does reaching the end of the order.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl Is Nothing Then Return Nothing

        If Not nextControl.TabStop Then
            Return GetNextControl(nextControl, True, currentIndex, limit)
        Else
            Return nextControl
        End If

    End Function

    ''' <summary>
    ''' Moves focus among tab stops, including nested controls, and wraps from the last back to the
    ''' first.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself picks the first tab stop in the dialog; a NonMaskedTextBox
        ' that gets focus also has its selection reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class
End Namespace
