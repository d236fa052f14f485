' Builds and runs one WinForms screen by wiring together Fields, DataBinder, BusinessLogic,
' Controller and View, each of which is given this Configuration so they can reach one another
' through it. Initialise checks the user's permission for the legacy projects security group and
' then creates the collaborators once, in an order that matters because the Controller constructor
' reads Fields and BusinessLogic to attach its click handlers. ShowScreen clears the cached item,
' runs Refresh and only afterwards marks the screen initialised, so the first Refresh always
' reloads the controls. Failures in Initialise and Refresh go to SetAbortAndClose, and a set abort
' flag is reported to MainForm. State is a read-only bundle of three flags, and Controller only
' connects buttons to BusinessLogic handlers.
Option Explicit On
Option Infer On

Imports TELRAREL.Common
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Main.Screens.LegacyProject.Details
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Enums
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace LegacyProject.Details

  ''' <summary>
  ''' Owns one instance of each collaborator; each is created with a reference back to this object,
  ''' which is how they share Fields, DataBinder and BusinessLogic.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    '/====================================================/
    '/= Fields
    '/====================================================/
    Private _view As View
    ''' <summary>
    ''' These stay Nothing until Initialise passes the permission check, so the properties that
    ''' expose them return Nothing before then or when access is denied.
    ''' </summary>
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Set by Initialise with a cast from the interface argument; that cast sits outside the Try
    ''' block, so an argument of another type raises an error from Initialise instead of reaching
    ''' SetAbortAndClose.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    '/====================================================/
    '/= Gets and sets
    '/====================================================/
    Friend ReadOnly Property Screen
      Get
        ' Declared without a type, so it returns Object and the members used on it below, such as
        ' ActiveControl, GetNextControl and SelectNextControl, are resolved at run time.
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return Me._businessLogic
      End Get
    End Property


    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return Me._dataBinder
      End Get
    End Property


    Friend ReadOnly Property Fields() As Fields
      Get
        ' Casts the base class's _fields to this screen's Fields type; returns Nothing until
        ' Initialise has created it.
        Return CType(Me._fields, Fields)
      End Get
    End Property


    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        ' Assumes the content panel has an active control; if it has none, reading Name fails
        ' instead of returning False.
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      ' Cleared so that the first Refresh after this call reloads every control through
      ' RefreshControls.
      Me.IsInitialised = False
      ' Resets any abort left by an earlier run, so the Finally block below reports only failures
      ' from this call.
      ClearAbortAndClose()
      Me.ScreenName = "LegacyProject.Details"
      Me.ScreenTitle = "Legacy Project Details"
      ' When access is denied, no collaborator is created at all, so the screen must not go on to
      ' ShowScreen or Refresh, which use Fields and the DataBinder.
      If (WFSV.CurrentUser.SecurityContext.GetPermissionType(Common.DAL.Constants.SecurityGroup.LEGACY_PROJECTS, False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", Common.DAL.Constants.SecurityGroup.LEGACY_PROJECTS), "You do not have permission to access to this screen", "Initialise")
      Else
        Try
          ' Each collaborator is created only if missing, so calling Initialise again reuses the
          ' same objects. Fields and BusinessLogic must exist before the Controller, whose
          ' constructor attaches handlers to their members, and the View is created last.
          If Me._fields Is Nothing Then
            Me._fields = New Fields(Me)
          End If
          If Me._dataBinder Is Nothing Then
            Me._dataBinder = New DataBinder(Me)
          End If
          If Me._businessLogic Is Nothing Then
            Me._businessLogic = New BusinessLogic(Me)
          End If
          If Me._controller Is Nothing Then
            Me._controller = New Controller(Me)
          End If
          If Me._view Is Nothing Then
            Me._view = New View(Me)
          End If
          ' The default tab is chosen before the View initialises.
          Fields.Tabs.SelectDefaultTab(True)
          Me._view.Initialise()
        Catch s As ScreenDataException
          ' A ScreenDataException supplies its own message, parameter text and user message; any
          ' other exception passes only the exception itself.
          SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing)
        Catch ex As Exception
          SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
          ' Runs after either catch, so any failure inside the Try ends in ScreenCriticalError.
          If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
          End If
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Each text box is paired with its _Label, and the four buttons and MainTab follow; a control
    ''' added to Fields gets no permission applied unless it is also listed here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ActualFinishDateTextBox.ControlPermissions.ApplyPermissionType()
        .ActualFinishDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AdminCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .AdminCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AdminUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .AdminUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CCHClientIDTextBox.ControlPermissions.ApplyPermissionType()
        .CCHClientIDTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CCHClientSubIDTextBox.ControlPermissions.ApplyPermissionType()
        .CCHClientSubIDTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CCHProjectComplexityTextBox.ControlPermissions.ApplyPermissionType()
        .CCHProjectComplexityTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CCHProjectIDTextBox.ControlPermissions.ApplyPermissionType()
        .CCHProjectIDTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CoordinatorCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .CoordinatorCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CoordinatorUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .CoordinatorUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EndPointTextTextBox.ControlPermissions.ApplyPermissionType()
        .EndPointTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FileHolderCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .FileHolderCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FileHolderUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .FileHolderUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FrontLoadDateTextBox.ControlPermissions.ApplyPermissionType()
        .FrontLoadDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FrontloaderCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .FrontloaderCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FrontloaderUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .FrontloaderUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsNotCompleteCheckBox.ControlPermissions.ApplyPermissionType()
        .IsNotCompleteCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .MIDaysTextBox.ControlPermissions.ApplyPermissionType()
        .MIDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MIReceivedDateTextBox.ControlPermissions.ApplyPermissionType()
        .MIReceivedDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MISentToClientDateTextBox.ControlPermissions.ApplyPermissionType()
        .MISentToClientDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MISentToTCDateTextBox.ControlPermissions.ApplyPermissionType()
        .MISentToTCDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .OfficeNameTextBox.ControlPermissions.ApplyPermissionType()
        .OfficeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PreparerCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .PreparerCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PreparerUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .PreparerUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProjectComplexityNameTextBox.ControlPermissions.ApplyPermissionType()
        .ProjectComplexityNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProjectNameTextBox.ControlPermissions.ApplyPermissionType()
        .ProjectNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProjectOfficeTextBox.ControlPermissions.ApplyPermissionType()
        .ProjectOfficeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProjectStatusTextBox.ControlPermissions.ApplyPermissionType()
        .ProjectStatusTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProjectTypeCodeTextBox.ControlPermissions.ApplyPermissionType()
        .ProjectTypeCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ReviewerCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .ReviewerCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ReviewerUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .ReviewerUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SalesPersonCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .SalesPersonCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SalesPersonUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .SalesPersonUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SignerCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .SignerCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SignerUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .SignerUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TaxContactCCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
        .TaxContactCCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TaxContactUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
        .TaxContactUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TaxYearTextTextBox.ControlPermissions.ApplyPermissionType()
        .TaxYearTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AddProjectButton.ControlPermissions.ApplyPermissionType()
        .EditProjectButton.ControlPermissions.ApplyPermissionType()
        .LegacyProject_CanNotBeConvertedButton.ControlPermissions.ApplyPermissionType()
        .Main_EditClientButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()
      ' Events are suppressed while CacheItem is cleared, so handlers do not react to the reset.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False
      ' IsInitialised is still False from Initialise at this point, so Refresh reloads the
      ' controls. It becomes True only after the initial values are recorded.
      Refresh()
      DataBinder.SetControlInitialValues()
      Me.IsInitialised = True
    End Sub

    ''' <summary>
    ''' Redraws the screen from current data: controls are reloaded only when needed, then captions,
    ''' subtitle, enabled state and focus are set while drawing is suspended.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        ' Suppress screen painting until we have finished WYSIWYG layout, otherwise components can take a long time to resize, reposition and hide/show
        Fields.Tabs.SuspendDrawing()

        ' Load all selectors' items
        If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          ' For example, with IsInitialised True, IsDirty False and SCREENDATA valid, the reload
          ' is skipped and the controls keep their loaded items.
          Me._dataBinder.RefreshControls()
        End If
        Me.IsContentShowing = True

        '---------------------------------------
        'conditional text goes here...
        '---------------------------------------
        Fields.LegacyProject_CanNotBeConvertedButton.Caption = "Disable Conversion"
        ' The caption is first set to "Disable Conversion" and then overridden when
        ' CanNotBeConverted is true. So if both flags are True the button reads "Allow
        ' Conversion", and if both are False it keeps "Disable Conversion".
        If Fields.IsConvertible Then
          Fields.LegacyProject_CanNotBeConvertedButton.Caption = "Disable Conversion"
        End If

        If Fields.CanNotBeConverted Then
          Fields.LegacyProject_CanNotBeConvertedButton.Caption = "Allow Conversion"
        End If

        Select Case Fields.Tabs.SelectedTab
          Case "Main"
        End Select

        ' The subtitle text is computed by the DataBinder from the loaded data.
        Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

        ' Enable/disable controls based on current data
        Me._businessLogic.RefreshState()

        ' Start with focus set to first user control
        SelectInitialControl()

        ' Menu items are refreshed only when this flag is set.
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' Resume screen painting
        Fields.Tabs.ResumeDrawing()
      Catch s As ScreenDataException
        SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' Unlike Initialise, an abort here is reported only when IsNotValidation is also true.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Depends on _view, which exists only after Initialise has run past the permission check.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return Me._view.CreateScreen()
    End Function

    ''' <summary>
    ''' Key handling is delegated entirely to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      Me._businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' Guards against navigation before Initialise has created Fields and its Tabs, in which case
      ' nothing happens.
      If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
        Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

    ''' <summary>
    ''' Does nothing when no initial control has been set; otherwise it focuses and then selects
    ''' that control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.[Select]()
      End If
    End Sub

    '/====================================================/
    '/= Wrappers to Screen GetNextControl() method
    '/====================================================/
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      'The problem with getnextcontrol function is if you are dealing with controls that have Tabstop set to false, or if they have child controls which have this property set to false,
      'then GetNextControl won't pick them up. In fact, the caveat doesn't end there as it will get into infinte loops if the last control has tabstop set to false.In my case, all
      'my panels had the tabstop set to false, and the last control of every panel was a child container which  doesn't have tabstops either. I solved my problem by recursively going
      'into control collection of every container until I found a control which is visible and has Tabstop set to True. 
      'https://stackoverflow.com/questions/12132376/how-to-iterate-through-next-control-based-on-tabindex-irregardless-of-tabstop
      'after extensive testing we found the following situtations which will reach the loop limit:
      'action plan tab. Reach limit and fix the control whether it is tabstop or not
      'firm gathering ev tab. reached limit

      currentIndex += 1

      ' currentIndex goes up once per call, including the recursive ones. With the defaults, the
      ' first call makes it 1 and the 51st nested call makes it 51, which exceeds 50 and returns
      ' Nothing.
      If currentIndex > limit Then
        Return Nothing
      End If

      ' Relies on the content panel's GetNextControl, which follows tab order from currentControl
      ' in the given direction.
      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
        ' The recursive call passes True, so once a non-tab-stop control is met the search goes on
        ' forward whatever isForward was. Only TabStop is tested, not visibility.
        Return GetNextControl(nextControl, True, currentIndex, limit)
      Else
        ' This is either Nothing, meaning no next control exists, or the first control found with
        ' TabStop set.
        Return nextControl
      End If


    End Function

    ''' <summary>
    ''' Moves focus using the standard WinForms rules: only tab stops, child controls included, and
    ''' wrapping back to the first control after the last.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

  End Class

  ''' <summary>
  ''' Holds three flags that can be set only through the constructor; a default State has all three
  ''' False.
  ''' </summary>
  Public Structure State

    Private _HasNoProject As Boolean
    Private _HasProject As Boolean
    Private _IsNotConvertible As Boolean


    Public ReadOnly Property HasNoProject As Boolean
      Get
        Return _HasNoProject
      End Get
    End Property

    Public ReadOnly Property HasProject As Boolean
      Get
        Return _HasProject
      End Get
    End Property


    Public ReadOnly Property IsNotConvertible As Boolean
      Get
        Return _IsNotConvertible
      End Get
    End Property

    ''' <summary>
    ''' Arguments are stored by position. Nothing here checks HasNoProject against HasProject, so
    ''' callers can pass both True or both False.
    ''' </summary>
    Public Sub New(HasNoProject As Boolean, HasProject As Boolean, IsNotConvertible As Boolean)
      _HasNoProject = HasNoProject
      _HasProject = HasProject
      _IsNotConvertible = IsNotConvertible
    End Sub

  End Structure

  ''' <summary>
  ''' Has no state of its own; its only job is to attach handlers when it is built.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic to exist already, which Initialise ensures by
    ''' creating them first. Each construction adds the handlers again, and Initialise builds this
    ''' once per Configuration.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      With config
        AddHandler .Fields.AddProjectButton.Click, AddressOf .BusinessLogic.ADDPROJECTBUTTON_Click
        AddHandler .Fields.EditProjectButton.Click, AddressOf .BusinessLogic.EDITPROJECTBUTTON_Click
        AddHandler .Fields.LegacyProject_CanNotBeConvertedButton.Click, AddressOf .BusinessLogic.LegacyProject_CanNotBeConvertedButton_Click
        AddHandler .Fields.Main_EditClientButton.Click, AddressOf .BusinessLogic.MAIN_EDITCLIENTBUTTON_Click
      End With
    End Sub

  End Class

End Namespace
