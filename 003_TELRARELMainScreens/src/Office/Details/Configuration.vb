Option Explicit On
Option Infer Off
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Office.Details

  ''' <summary>
  ''' Screen configuration for office details. Initialise builds the helper objects, ShowScreen and
  ''' Refresh populate the controls, and the focus methods move through tab order on the content
  ''' panel.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    #Region "Attributes"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Initialise sets this with CType, which throws InvalidCastException if given any other
    ''' ISpawnParameters type. The cast runs before the Try, so that error never reaches
    ''' SetAbortAndClose.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

#End Region

    ''' <summary>
    ''' Gets the panel instance created from within the configuration's 'Build' method; ie. the module's 'Screen'.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        ' Screen is typed Object, so its members (ActiveControl, GetNextControl,
        ' SelectNextControl) are bound late at run time. The panel is looked up again on every
        ' access.
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend Shadows ReadOnly Property Fields As Fields
      Get
        ' Shadows the base member to expose this screen's own Fields type; the cast throws if
        ' _fields holds any other type.
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Matches by control Name, so this is true only while the focused control is named exactly
        ' "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary>
    ''' Initiallizes the screen.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      ' Cleared so the next Refresh rebinds every control; ShowScreen sets it back to True
      ' afterwards.
      IsInitialised = False
      ClearAbortAndClose()
      ScreenName = "Office.Details"
      ScreenTitle = "Office Details"
      ' *****************************************************************************************************************************************

      ' Check for security restricted permission
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("User Data Admin") = PermissionType.AccessDenied Then
        ' The permission check runs before any helper is created, so on denial Fields, DataBinder,
        ' BusinessLogic, Controller and View all stay Nothing.
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "User Data Admin"))
        Exit Sub
      End If

      Try

        ' Order matters: the Controller wires Fields events to BusinessLogic handlers, so both
        ' must exist before it is built. The Is Nothing guards stop a repeated Initialise from
        ' creating a second Controller, which would double every handler.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
        Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()

      Catch e As ScreenDataException
        ' ScreenDataException carries its own parameter text and user message; any other exception
        ' is passed on with default arguments.
        SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, , "Office.Details.Configuration")
      Catch ex As Exception
        SetAbortAndClose(ex, , , , , "Office.Details.Configuration")
      Finally
        ' Runs after either catch has set the abort flag, and hands the failure to the main form.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Apply the initial security permissions to the screen's controls.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        ' Apply Initial Control Permissions ************************************************************************************************
        .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
        .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .EmailRemoteServerIDComboBox.ControlPermissions.ApplyPermissionType()
        .EmailRemoteServerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .EmailSignatureTextBox.ControlPermissions.ApplyPermissionType()
        .EmailSignatureTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterAcceptanceTextTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterAcceptanceTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterAcceptanceURLTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterAcceptanceURLTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterInformationTextTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterInformationTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterInformationURLTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterInformationURLTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsEmailTextTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsInfoTextTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsInfoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsTextTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsURLTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsURLTextBox_Label.ControlPermissions.ApplyPermissionType()
        .OfficeNameTextBox.ControlPermissions.ApplyPermissionType()
        .OfficeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PhoneNoTextBox.ControlPermissions.ApplyPermissionType()
        .PhoneNoTextBox_Label.ControlPermissions.ApplyPermissionType()

        ' Apply Initial Container Permissions **********************************************************************************************
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Displays the screen and initialises the screen state.
    ''' This method can be overloaded but any subclass calling overriding should call this method.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      ' Suspend rendering while the screen is built and populated
      Fields.Tabs.SuspendDrawing()

      ' Suppress events as every control is updated, the DataStore cache in ModifyControl is also cleared and set to the value of the current control
      WFSV.IsSuppressEvents = True

      ' Initial cache settings
      SCREENDATA.CacheItem = Nothing

      ' Clear child screen's cache
      SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
      SCREENDATA.EmailRemoteServerIDComboBox_CACHEITEM = Nothing

      ' Register that events can be handled
      WFSV.IsSuppressEvents = False

      ' Populate screen's controls
      Refresh()

      ' Show ChildScreen's controls at the correct initial values
      DataBinder.SetControlInitialValues()

      ' Is Initialized
      IsInitialised = True

    End Sub

    ''' <summary>
    '''  Populates all the screen's controls, according to the screen state.
    ''' This method can be overloaded but any subclass calling overriding should call this method.
    ''' </summary>
    Public Overrides Sub Refresh()

      Try

        ' Suspend rendering while the screen is built and populated
        Fields.Tabs.SuspendDrawing()

        ' Validate controls
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()

        ' Create Main Screen
        IsContentShowing = True

        ' Default behaviours for the screen's initial showing
        Select Case Fields.Tabs.SelectedTab
          ' Only the Main tab has permissions to refresh here.
          Case "Main"
            _businessLogic.Main_RefreshControlPermissions()
        End Select

        ' Set the header text
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        _businessLogic.RefreshState()

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' Resume rendering
        Fields.Tabs.ResumeDrawing()

      Catch e As ScreenDataException
        SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, , "Office.Details.Configuration")
      Catch ex As Exception
        SetAbortAndClose(ex, , , , , "Office.Details.Configuration")
      Finally
        ' Dirty is cleared first so the critical-error close does not prompt to save.
        If IsAbortAndClose AndAlso IsNotValidation Then
          ' Set that the control is not dirty so the screen can be closed without a prompt
          DataBinder.IsDirty = False
          ' Reset control permissions
          BusinessLogic.Main_RefreshControlPermissions()
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Build and return the screen view i.e. the screen view container.
    ''' </summary>
    ''' <returns>Created screen</returns>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' Key down event handler
    ''' </summary>
    ''' <param name="key">Pressed key</param>
    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    ''' <summary>
    '''   Handles when the screen is shortcut to the next control
    ''' </summary>
    Public Overrides Sub SelectNext()
      ' Fields is Nothing when Initialise returned on access denial, so the shortcut then does
      ' nothing.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    ''' <summary>
    '''   Handles when the screen is shortcut to the previous control
    ''' </summary>
    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    '''  Selects a suitable control to focus on when the screen is refreshed.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

      ' Specify the first control visible that must be focused 
      If InitialControl IsNot Nothing Then
        ' InitialControl takes precedence; when it is unset, the first tab-stop control is chosen
        ' instead.
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

    ''' <summary>
    ''' Get next control
    ''' </summary>
    ''' <param name="currentControl">Current selected control</param>
    ''' <param name="isForward">Move forward in the order of tabs</param>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      ' Counts recursion depth. With the default limit of 50, at most 50 lookups are made, and
      ' Nothing is returned if every one lands on a control with TabStop False.
      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      ' Nothing passes straight through when there is no further control in that direction.
      Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Return nextControl
    End Function

    ''' <summary>
    ''' Given the pressed keys simulate the order of tabs
    ''' </summary>
    ''' <param name="currentControl">Current selected control</param>
    ''' <param name="isForward">Move forward in the order of tabs</param>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' wrap:=True moves from the last tab stop back to the first, and nested:=True includes
      ' controls inside child containers.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    '''   Find the first tab that has TabStop property set and determine to be the first focused.
    ''' </summary>
    Friend Sub SelectFirstControl()

      ' Starting from the panel itself, a forward move lands on its first tab-stop control.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' The type test guards the cast; other active control types are left as they were selected.
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

    End Sub

  End Class

End Namespace
