' Hosts the life insurance editor dialog on the base screen configuration: it sizes and names the
' dialog, checks the user's permission, builds the Fields, DataBinder, BusinessLogic, Controller
' and View components, and drives showing and refreshing the screen. ShowScreen clears the cached
' SCREENDATA items, then Refresh reloads controls through DataBinder and re-applies permissions
' and state through BusinessLogic. Initialise must run before ShowScreen, since it creates the
' components the later calls use and leaves IsInitialised False so the first Refresh reloads
' everything. Exceptions in these steps set the abort-and-close state instead of propagating, and
' the main form is then told of a critical error.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_LifeInsurance.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
    ''' <summary>
    ''' DialogForm is exposed as Object, so calls made through Screen, such as ActiveControl,
    ''' GetNextControl and SelectNextControl, are resolved late, at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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
    Friend ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True when the focused control's name is exactly CancelButton, so this depends on the
            ' cancel button control carrying that name.
            Return (Me.Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property
#Region "Base Dialog Member Implementations"
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Cleared so the first Refresh after ShowScreen reloads all controls and RefreshControls
        ' resets the field defaults; ShowScreen sets it back to True at its end.
        MyBase.IsInitialised = False
        MyBase.ClearAbortAndClose()

        '******************************************************************************************
        ' Set up the base configuration options here.
        ' All other configuration goes into  Fields.vb
        '******************************************************************************************
        MyBase.DialogWidth = 620
        MyBase.DialogHeight = 400

        MyBase.ScreenName = "TaxReturn_LifeInsurance.Editor"
        MyBase.ScreenTitle = "Life Insurance"
        '******************************************************************************************

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
        Else
            Try
                ' Fields is built first because the later constructors receive this configuration
                ' and Controller reads Fields and BusinessLogic to hook events; the Nothing checks
                ' keep existing instances if Initialise runs again, so handlers are not hooked a
                ' second time.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As Structures.ScreenDataException
                MyBase.SetAbortAndClose(ex)
            Catch ex As Exception
                MyBase.SetAbortAndClose(ex)
            Finally
                ' Both catch branches only record the exception; the critical error is reported
                ' here once, after either of them has set the abort state.
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Applies the configured permission type to each editable control, its label and the save
    ''' button; the cancel button is not included.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .LifeInsuranceNotesTextBox.ControlPermissions.ApplyPermissionType()
            .LifeInsuranceNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LifeInsuranceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .LifeInsuranceTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .LifeInsuranceYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .LifeInsuranceYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub
    Public Overrides Sub ShowScreen()
        '*******************************************************************************************************
        ' NOTE: To Inhitbit any ComboBox events and/or Tele Grid events - the first line in the sub MUST be:
        '       WFSV.IsSuppressEvents = True
        '       Do not forget to set to 'False' at the end of the code in this sub otherwise all will break!!
        '*******************************************************************************************************
        WFSV.IsSuppressEvents = True

        ' Clearing the cached row and both lookup lists makes RefreshControls fetch them again;
        ' events stay suppressed meanwhile so the combo box handlers in BusinessLogic do not
        ' react.
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.LifeInsuranceYNAnswerIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        ' Runs with IsInitialised still False, so controls are always reloaded here and default
        ' values are reset from the spawn parameters.
        Refresh()
        ' We need to tie down accept button
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        ' Set initial values for ComboBoxes only
        Me.DataBinder.SetControlInitialValues()
        ' Set last, so later Refresh calls reload controls only when the binder is dirty or the
        ' screen data is invalid.
        MyBase.IsInitialised = True

    End Sub
    Public Overrides Sub Refresh()

        Try
            ' Controls are reloaded when any of three holds: first show, a dirty binder or invalid
            ' screen data; otherwise the current control values are left as they are.
            If MyBase.IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
                _dataBinder.RefreshControls()
            End If

            MyBase.IsContentShowing = True
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Enabled)
            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As Structures.ScreenDataException
            MyBase.SetAbortAndClose(ex)
        Catch ex As Exception
            MyBase.SetAbortAndClose(ex)
        Finally
            ' Aborts flagged as validation failures are not reported to the main form as critical
            ' errors.
            If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
    ''' <summary>
    ''' InitialControl is preferred when set; otherwise focus moves to the first tab stop on the
    ''' dialog.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If MyBase.InitialControl IsNot Nothing Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
#End Region
#Region "Helper Functions"
    ''' <summary>
    ''' Each call raises currentIndex by one before moving, so with the default limit of 50 the 51st
    ''' nested call returns Nothing and at most 50 controls are examined. Each skip starts from the
    ''' skipped control itself, and Nothing is also returned when the form reports no further
    ''' control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        '**********************************************************************************************************************************
        ' This function calls in to GetNextControl recursively, bypassing controls that are not tab stops, until it finds a tab stop.
        '         Note1: If the next control is not a tab stop GetNextControl calls in to itself to find the next one until one is
        '               found!
        '         Note2: If GetNextControl cannot find such a control within 50 moves (the limit);
        '                it assumes that there is a severe flaw in the control structure and does not allow any further movement.
        '**********************************************************************************************************************************
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        End If
        Return nextControl

    End Function
    Friend Sub SelectNextControl(ByVal currentControl As Control, isForward As Boolean)
        ' Unlike GetNextControl, this lets the form pick the next tab stop itself, entering nested
        ' containers and wrapping from the last control back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab stop in tab order.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' Only a NonMaskedTextBox gets its selection reset after being focused.
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub
#End Region
End Class
End Namespace
