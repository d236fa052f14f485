Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports RENNONOR = TELRAREL.Common.Helpers.RENNONOR

Namespace TaxReturn_NonUSPrivatePension.Editor
''' <summary>
''' Sets up the dialog and creates, once each, the Fields, DataBinder, BusinessLogic, Controller and
''' View for this screen.
''' </summary>
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Dim _view As View
  Dim _dataBinder As DataBinder
  Dim _businessLogic As BusinessLogic
  Dim _controller As Controller

#Region " Properties "

  ' Note: Exposing SpawnParameters with public modifier so our form can get back to the parameters that were passed in.
  Public Property SpawnParameters As SpawnParameters

  ' Post Save Properties
  Friend Property IsCloseOnSave() As Boolean = True
  ''' <summary>
  ''' By default a successful save closes the dialog rather than resetting or reloading it.
  ''' </summary>
  Friend Property IsResetOnSave() As Boolean = False

  ' Note: We generally want to encapsulate access to the internal screen object so that anyone else using this class does
  '       not need to know or see specifics not already available on the base class, particularly implementation details.

#End Region

#Region " Properties - Generated "

  ''' <summary>
  ''' Typed as Object, so members called on Screen are late-bound.
  ''' </summary>
  Friend ReadOnly Property Screen As Object ' Encapsulate form rather thank exposing the internal object directly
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
      Return _fields
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

#Region " Initialise "

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    Me.SpawnParameters = spawnParameters ' Cast to own SpawnParameters so that we can access properties in depth

    IsInitialised = False
    ClearAbortAndClose()

    DialogWidth = 620
    DialogHeight = 371
    ScreenName = "TaxReturn_NonUSPrivatePension.Editor"
    ScreenTitle = "Non-US Private Pension"


    ' A Deny permission exits before any of the screen's parts are created.
    If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.Deny Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
      Exit Sub
    End If

    Try

      ' Each part is created only if missing, so calling Initialise again reuses the existing
      ' instances.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

#End Region

#Region " Apply Initial Permissions "

  Public Overrides Sub ApplyInitialPermissions()

    With Fields

      ' By default all fields are set to hidden.
      .NonUSPrivatePensionNotesTextBox.ControlPermissions.ApplyPermissionType()
      .NonUSPrivatePensionNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .NonUSPrivatePensionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .NonUSPrivatePensionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

#End Region

#Region " Show Screen "

  Public Overrides Sub ShowScreen()

    ' Suppress events during setup
    Settings.WFSV.IsSuppressEvents = True

    ' Set Cache Initial Values
    
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM = Nothing
    
    ' Restore events
    Settings.WFSV.IsSuppressEvents = False

    ' Refresh content data
    Refresh()

    ' Set Initial Keypress Button
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

    ' Load Control Initial Values
    DataBinder.SetControlInitialValues()

    ' Set only after initial values are loaded. The Refresh above therefore always rebinds,
    ' because IsInitialised is still False at that point.
    IsInitialised = True

  End Sub

#End Region

#Region " Refresh "

  ''' <summary>
  ''' Refresh form content if already initialised. Update initial values and states.
  ''' </summary>
  Public Overrides Sub Refresh()

    Try

      ' Controls are rebound when the screen is first shown, has unsaved changes, or holds invalid
      ' data. Otherwise the current values are kept.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
      
      IsContentShowing = True
      
      ' Permissions are set before state, the same order the answer-change handler uses.
      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ReBinding)
      _businessLogic.RefreshState()

      ' Set the first control in the tab order
      SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' The critical error is raised only when IsNotValidation is also true.
      If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

#End Region

#Region " Business Logic "

  ''' <summary>
  ''' Get Screen View
  ''' </summary>
  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

#End Region

#Region " KeyDown "

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

#End Region

#Region " Select Initial Control "

  Overrides Sub SelectInitialControl()

    If InitialControl IsNot Nothing Then

      InitialControl.Focus()
      InitialControl.Select()

    Else
      ' default behaviour
      SelectFirstControl()

    End If

  End Sub

#End Region

#Region " Setting Focus to Controls - Generated "

  ''' <summary>
  ''' Gets the next control in the tab order given the current control. 
  ''' Controls not tab stop and those controls contained by panels are tested recursively up to a limit.
  ''' </summary>
  ''' <param name="currentControl"></param>
  ''' <param name="isForward"></param>
  ''' <returns></returns>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

    ' The depth counter stops the recursion after the limit (50 by default) and returns Nothing,
    ' for example when no reachable control is a tab stop.
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim ctl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

    If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
      Return GetNextControl(ctl, True, currentIndex, limit)
    Else
      Return ctl
    End If

  End Function

  ''' <summary>
  ''' Select Next Control
  ''' </summary>
  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' wrap:=True sends focus from the last tab stop back to the first, and nested:=True includes
    ' controls inside panels.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  ''' <summary>
  ''' Select First Control
  ''' </summary>
  Friend Sub SelectFirstControl()
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
  End Sub

#End Region

End Class
End Namespace
