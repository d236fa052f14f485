' Configuration drives a residential-address editor dialog by checking the user's access to the
' "TDO Submissions" security group and then building the fields, data binder, business logic,
' controller and view, each handed this object so they reach one another through it. ShowScreen
' clears cached screen data with events suppressed and then calls Refresh. After that it makes the
' save button the dialog's accept button and sets initial control values. Refresh reloads controls
' only when needed, then reapplies permissions and state and sets focus. Errors in Initialise or
' Refresh go through SetAbortAndClose and are reported to the main form.
Imports RalnoRo
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common

Namespace TaxReturn_ResidentialAddress.Editor


Public Class Configuration
    Inherits WinForms.Base.Configuration

    ''' <summary>
    ''' These collaborators are created once in Initialise and reused if Initialise runs again.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Sub New()
        MyBase.New()
        ' Defaults are close-on-save set and reset-on-save cleared.
        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub

    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    ''' <summary>
    ''' Because the dialog is returned as Object, calls made through Screen below, such as
    ''' ActiveControl and GetNextControl, are late-bound.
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
            Return _fields
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get

            ' This matches the focused control by its Name text, not by reference.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(parameters As WinForms.Interfaces.ISpawnParameters)
        ' The cast comes before the Try, so a parameters object of another type throws out of
        ' Initialise rather than going through SetAbortAndClose.
        Me.SpawnParameters = CType(parameters, SpawnParameters)
        ' Clearing these flags lets a repeated Initialise start clean, and it forces the first
        ' Refresh to reload controls.
        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 429
        ScreenName = "TaxReturn_ResidentialAddress.Editor"
        ScreenTitle = "Residential Address"
        ' On denial the method returns before any collaborator is built.
        If WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
                       "You do not have permission to access to this screen",
                       "Initialise")
            Exit Sub 'Don't do the rest.

        End If
        Try
            ' Each collaborator is built in this order and given Me.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch se As Structures.ScreenDataException
            SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, Nothing)
        Catch e As Exception
            SetAbortAndClose(e, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Finally runs after either catch, so the main form learns of the critical error
            ' whenever the abort flag was set.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try
    End Sub

    ''' <summary>
    ''' ApplyPermissionType to all screen and children controls
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        ' Each editable field and its label gets its permission applied, and then the save button
        ' does.
        With Fields

            .ResidenceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .ResidenceTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentialApartmentNoTextBox.ControlPermissions.ApplyPermissionType()
            .ResidentialApartmentNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentialCountryIDComboBox.ControlPermissions.ApplyPermissionType()
            .ResidentialCountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentialCountyTextBox.ControlPermissions.ApplyPermissionType()
            .ResidentialCountyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentialPostCodeTextBox.ControlPermissions.ApplyPermissionType()
            .ResidentialPostCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentialStreetAddressTextBox.ControlPermissions.ApplyPermissionType()
            .ResidentialStreetAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentialTownTextBox.ControlPermissions.ApplyPermissionType()
            .ResidentialTownTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentialUSStateIDComboBox.ControlPermissions.ApplyPermissionType()
            .ResidentialUSStateIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub
    ''' <summary>
    ''' Reset to clear out any values set in in a previous entity.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        ' Events stay suppressed while the cached items are cleared, so change handlers do not
        ' fire on the emptied data.
        WinForms.Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.ResidenceTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ResidentialCountryIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ResidentialUSStateIDComboBox_CACHEITEM = Nothing
        WinForms.Settings.WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here because it is only set at the end of this method, so
        ' Refresh always calls RefreshControls on first show.
        Me.Refresh()

        ' Pressing Enter in the dialog clicks the save button.
        DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        DataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Controls are reloaded on first show, when the binder is dirty, or when screen data
            ' is invalid, and otherwise the shown values are kept.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Data, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()
            If Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch se As Structures.ScreenDataException
            SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, Nothing)
        Catch e As Exception
            SetAbortAndClose(e, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Unlike Initialise, a critical error is raised here only when IsNotValidation also
            ' holds.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then
            InitialControl.Focus() 'ActiveControl must be set or SelectNextControl will not select 'initial'
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' The method recurses past controls whose TabStop is False. currentIndex counts the calls:
    ''' with defaults the first call makes it 1, and after 50 skips the 51st call returns Nothing.
    ''' It also returns Nothing when the form has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean,
                                  Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        'IsForward provides direction

        currentIndex += 1 'Increment here to avoid changing variable at all call points.
        If currentIndex > limit Then Return (Nothing)

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        'Screen is a DialogForm

        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
            Return nextControl
        End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Only tab-stop controls are chosen, nested children count, and the search wraps past the
        ' last control to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control, and a non-masked
        ' textbox then has its selection reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub
End Class
End Namespace
