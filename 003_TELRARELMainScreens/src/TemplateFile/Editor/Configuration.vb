' Initialise stores the spawn parameters, sets the dialog size and title, and stops users denied
' the Admin security group. It then creates the fields, data binder, business logic, controller
' and view. ShowScreen clears SCREENDATA.CacheItem so that the first Refresh loads the controls,
' and only then marks the screen initialised. After that, Refresh reloads controls only when the
' data binder is dirty or the cache item is no longer valid. Each Refresh then recomputes the save
' and cancel buttons, the subtitle and the state before choosing a control to focus.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TemplateFile.Editor
  ''' <summary>
  ''' Builds the template file editor's parts, checks access and drives the show and refresh cycle
  ''' for one template file record.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Replaced on each Initialise. BusinessLogic writes the saved TemplateFileID here before
    ''' refreshing when the editor neither closes nor resets on save.
    ''' </summary>
    Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' With these defaults a successful save sets the dialog result to OK, and the reset path in
    ''' BusinessLogic does not run.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed Object, so calls through it such as ActiveControl and GetNextControl are bound at run
    ''' time against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return DialogForm
      End Get
    End Property

#End Region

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
        Return _Fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      ' Cleared first so that the next ShowScreen and Refresh treat the screen as not yet loaded;
      ' any earlier abort state is dropped.
      MyBase.IsInitialised = False
      MyBase.ClearAbortAndClose()

      'screen settings
      MyBase.DialogWidth = 600
      MyBase.DialogHeight = 260
      MyBase.ScreenName = "TemplateFile.Editor"
      MyBase.ScreenTitle = "Template File"

      ' The check runs before any parts exist, so a denied user leaves the fields, binder and view
      ' uncreated.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin", False) = PermissionType.AccessDenied Then
        AccessDenied($"User has Access Denied permission for Admin Security Group", "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      ' Parts are created only when missing, so a repeated Initialise keeps the existing
      ' instances.
      Try
        'create objects
        If _Fields Is Nothing Then _Fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Reports the failure through the main form once either Catch has set the abort state.
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Applies each listed control's permission type once. The save button's Enabled or Hidden
    ''' state is set later through ModalPermissionType by BusinessLogic.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .TemplateNameTextBox.ControlPermissions.ApplyPermissionType()
        .TemplateNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TemplateDescTextBox.ControlPermissions.ApplyPermissionType()
        .TemplateDescTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FileRefFullNameTextBox.ControlPermissions.ApplyPermissionType()
        .FileRefFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Main_SelectFileButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' refresh screen content
    ''' </summary>
    Public Overrides Sub ShowScreen()
      'initial show of screen
      WFSV.IsSuppressEvents = True
      'clear userscreendata
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False

      ' The cache item was just cleared and IsInitialised is still False, so this Refresh reloads
      ' the controls.
      Refresh()

      ' Pressing Enter in the dialog clicks the save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      _dataBinder.SetControlInitialValues()
      ' Set only after the first full refresh. From here on, Refresh reloads controls only when
      ' the binder is dirty or the cache item is no longer valid.
      MyBase.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        'only load screen data if required
        If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        MyBase.IsContentShowing = True

        ' Runs after the controls are loaded, so the save button is enabled only when the loaded
        ' data is both dirty and valid.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.CalculatedValue)

        Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle

        ' Resets and reapplies the save button's permission, using the state derived from whether
        ' TemplateFileID has a value.
        _businessLogic.RefreshState()

        SelectInitialControl()

        'optional refresh of menu counts
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' An abort is reported as a critical error only when IsNotValidation is also true.
        If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      'business logic active key down events
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' A control set in InitialControl takes precedence; otherwise focus goes to the first tab
      ' stop.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Each call adds one to currentIndex and stops at limit. Starting at 0, the first call has
    ''' index 1, so with the default limit at most 50 lookups run and the 51st call returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing Else Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward) : If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then Return GetNextControl(nextControl, True, currentIndex, limit) Else Return nextControl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Skips controls without a tab stop, enters containers and wraps at either end;
      ' BusinessLogic calls it for F7 and F8.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects the form's first tab stop control.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

  End Class

End Namespace
