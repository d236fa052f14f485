Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.TaxDependent.Editor
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Pages
Imports RalnoRo.WinForms.Layout.Tabs
Imports Telerik.WinControls.UI
Imports System.Windows.Forms

Namespace TaxDependent.Editor

''' <summary>
''' The screen specific Configuration class
''' </summary>
Public Class Configuration 
    
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Variables "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _SpawnParameters As SpawnParameters
    Private _IsCloseOnSave As Boolean = True

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' This is just to support the current interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set
            _SpawnParameters = Value
        End Set
    End Property

#End Region

#Region " Internal Properties "

    ''' <summary>
    ''' Determines whether to close on save.  Should be set in the screen Initialise method if not true.
    ''' </summary>
    ''' <remarks>only CloseOnSave or ResetOnSave should be true</remarks>
    Friend Property IsCloseOnSave As Boolean
        Get
            Return _IsCloseOnSave
        End Get
        Set(value As Boolean)
            _IsCloseOnSave = value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether to reset screen on save.
    ''' </summary>
    ''' <remarks>only CloseOnSave or ResetOnSave should be true</remarks>
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Can be used to change configuration settings.
    ''' </summary>
    ''' <remarks>Alternative to dynamic SCREEN as SCREEN is not available before ShowScreen</remarks>
    Friend ReadOnly Property Screen As Object
        Get
            ' Typed as Object, so every member used through Screen (ActiveControl, GetNextControl,
            ' SelectNextControl) is resolved late, at run time, and a misspelt member only fails
            ' when that line runs.
            Return DialogForm
        End Get
    End Property

    ''' <summary>
    ''' A reference to most Screen data. Changes to this disappear on non save.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    ''' <summary>
    ''' Handles the binding of data to screen, and the reading of data from the screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    ''' <summary>
    ''' A reference to all the screen field controls
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control's Name is exactly "CancelButton". The match is on the
    ''' control's Name text, so renaming that control changes the result.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Sets up class variables used by the screen and screen components
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Initialise(parameters As ISpawnParameters)

        ' Stored first so the parameters are in place before any screen component is built below.
        Me.SpawnParameters = parameters

        ' Both the initialised flag and the abort state are reset, so a repeated Initialise starts
        ' clean. With IsInitialised False, the first Refresh from ShowScreen always repopulates
        ' the controls.
        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 470
        DialogHeight = 632
        ScreenName = "TaxDependent.Editor"
        ScreenTitle = "Dependent"

        ' The permission check comes before any component is built. When access is denied, none of
        ' Fields, DataBinder, BusinessLogic, Controller or View is created.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
                             "You do not have permission to access to this screen",
                             "Initialise")
        Else
            Try
                ' The order matters. Controller's constructor reads Fields and BusinessLogic to
                ' attach its handlers, so both must exist first. Each object is created only when
                ' it is still Nothing, so calling Initialise again keeps the existing objects and
                ' does not attach the handlers a second time.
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
                                 ex.UserErrorMessage,
                                 Nothing,
                                 "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependent\TaxDependent.Editor\Configuration.vb",
                                 "Initialise")
            Catch ex As Exception
                SetAbortAndClose(ex,
                                 Nothing,
                                 Nothing,
                                 Nothing,
                                 Nothing,
                                 "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependent\TaxDependent.Editor\Configuration.vb",
                                 "Initialise")
            Finally
                ' Runs after either catch has set the abort flag, and also after any abort state
                ' set inside the Try.
                If IsAbortAndClose Then
                    'ERROR
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets the permissions of screen controls during initialisation.  
    ''' Note that permissions are not set during Refresh and must be set in BusinessLogic.Main_RefreshControlPermissions.
    ''' </summary>
    ''' <remarks>Complex composite controls may need to have their components permissions set also</remarks>
    Public Overrides Sub ApplyInitialPermissions()

        ' Each field and its label get permissions. MainCancelButton is not in this list.
        With Fields
            .BirthDateDatePicker.ControlPermissions.ApplyPermissionType()
            .BirthDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .CompositeSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
            .CompositeSocialSecurityNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ContributionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .ContributionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .EndDateDatePicker.ControlPermissions.ApplyPermissionType()
            .EndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .FirstNameTextBox.ControlPermissions.ApplyPermissionType()
            .FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FTEYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .FTEYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .GreenCardYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .GreenCardYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .HouseholdDaysTextBox.ControlPermissions.ApplyPermissionType()
            .HouseholdDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
            .HouseholdYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .HouseholdYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .LastNameTextBox.ControlPermissions.ApplyPermissionType()
            .LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MiddleNameTextBox.ControlPermissions.ApplyPermissionType()
            .MiddleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
            .OtherRelationshipTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
            .StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
            .TaxRelationshipIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .USCitizenYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .USCitizenYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Initialises screen specific values.
    ''' </summary>
    ''' <remarks>Screen values are restored after Refresh</remarks>
    Public Overrides Sub ShowScreen()

        ' The cached combo items are cleared while IsSuppressEvents is True. It is set back to
        ' False before Refresh, so Refresh and everything after it run with events enabled.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        'code begin 
        'user code 
        SCREENDATA.ContributionYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.FTEYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = Nothing
        SCREENDATA.USCitizenYNAnswerIDComboBox_CACHEITEM = Nothing
        'code end 
        WFSV.IsSuppressEvents = False

        'Needs to be automatically called
        Refresh()
        ' Must come after Refresh. In Windows Forms, pressing Enter on the dialog clicks the
        ' AcceptButton, so Enter here triggers the save button's click.
        CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        ' Taken after Refresh has filled the controls, so the recorded initial values match what
        ' the user first sees.
        DataBinder.SetControlInitialValues()

        ' Set last, so the Refresh call above always took the full RefreshControls path.
        IsInitialised = True
    End Sub

    ''' <summary>
    ''' Populates controls with data and changes the State according to changes in SCREEN DATA (and according to State for other controls)
    ''' </summary>
    ''' <remarks>Screen values are restored from ShowScreen or after an override of this</remarks>
    Public Overrides Sub Refresh()

        Try
            'optimization: if screen data unchanged do not refresh the controls
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            'code BEGIN
            IsContentShowing = True
            ' Permissions are set here on every refresh, because ApplyInitialPermissions runs only
            ' during initialisation.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ReadOnly, Nothing)

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
   
            ' State is refreshed before the initial control is selected, so focus is placed after
            ' the controls have their current state.
            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            'code END
        Catch ex As ScreenDataException
            SetAbortAndClose(ex,
                             ex.Message,
                             ex.ParameterText,
                             ex.UserErrorMessage,
                             Nothing,
                             "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependent\TaxDependent.Editor\Configuration.vb",
                             "Refresh")
        Catch ex As Exception
            SetAbortAndClose(ex,
                             Nothing,
                             Nothing,
                             Nothing,
                             Nothing,
                             "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependent\TaxDependent.Editor\Configuration.vb",
                             "Refresh")
        Finally
            ' Unlike Initialise, an abort is reported as critical only when IsNotValidation is
            ' True.
            If IsAbortAndClose AndAlso IsNotValidation Then
                'ERROR
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Get the screen layout or view
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' Handles processing of Key Down events.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <remarks></remarks>
    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Only select the initial control if it has been set during initialisation.  Use InitialControl property.  
    ''' </summary>
    ''' <remarks>Only use to force an initial control.  Otherwise leave to use default select</remarks>
    Public Overrides Sub SelectInitialControl()
        ' Focus and Select are both called on an explicitly set InitialControl. Without one, focus
        ' goes to the first tab stop.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

#End Region

#Region " Internal Methods "

    ''' <summary>
    ''' Gets the next or previous enabled control 
    ''' </summary>
    ''' <param name="currentControl"></param>
    ''' <param name="isForward"></param>
    ''' <param name="currentIndex"></param>
    ''' <param name="limit"></param>
    ''' <returns></returns>
    ''' <remarks>True by default - walks through all parent nested containers</remarks>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean,
                                   Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        ' The recursion depth is counted here. Starting from 0, the first call works at 1. With
        ' the default limit of 50, the 51st nested call returns Nothing instead of recursing
        ' without end when no control has TabStop set.
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        ' A control without TabStop is skipped by searching onward from it in the same direction.
        ' A Nothing from Screen.GetNextControl is returned as it is.
        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
            ctl = GetNextControl(ctl, isForward, currentIndex, limit)
        End If
        Return ctl
    End Function

    ''' <summary>
    ''' Sets focus to the next enabled control 
    ''' </summary>
    ''' <param name="currentControl"></param>
    ''' <param name="isForward"></param>
    ''' <remarks>True by default - walks through all parent nested containers</remarks>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' With wrap set, moving forward from the last tab stop goes back to the first one, and
        ' backward from the first goes to the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Sets focus to the next enabled control 
    ''' </summary>
    ''' <remarks>Normally not run in Refresh after initial ShowScreen</remarks>
    Friend Sub SelectFirstControl()
        ' Searching forward from the form itself gives the first tab-stop control in tab order,
        ' including controls in nested containers.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        ' Only a NonMaskedTextBox has its selection reset. Any other control type is left as it
        ' was when focused.
        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
            CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If
    End Sub

#End Region

End Class

End Namespace
