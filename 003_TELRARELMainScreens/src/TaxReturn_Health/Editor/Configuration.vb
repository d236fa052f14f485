#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict Off

#End Region

#Region " Imports Statements "

Imports System.ComponentModel
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

#End Region

Namespace TaxReturn_Health.Editor

  ''' <summary>
  ''' Builds and owns the screen parts and runs the show and refresh sequence.
  ''' </summary>
  Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Level Variables "

    ' NOTE: We need to maintain a strong reference to the view and data binder objects
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Private _SpawnParameters As SpawnParameters
    Private _IsCloseOnSave As Boolean
    Private _IsResetOnSave As Boolean
#End Region

#Region " Constructor "

    ''' <summary>
    ''' By default a successful save closes the dialog and does not reset it.
    ''' </summary>
    Public Sub New()
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

#End Region

#Region " Public Properties "

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

#End Region

#Region " Internal Properties "

    Friend Property IsCloseOnSave As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(value As Boolean)
        _IsCloseOnSave = value
      End Set
    End Property
    Friend Property IsResetOnSave As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(value As Boolean)
        _IsResetOnSave = value
      End Set
    End Property

    ''' <summary>
    ''' The property is typed Object, so with Option Strict Off the ActiveControl and next-control
    ''' calls on it are late-bound.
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
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Check if the cancel button is active
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' An active control must exist when this is read.
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Initialise the screen data once only
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      ' This sits outside the Try, so spawn parameters of another type throw straight to the
      ' caller.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 270
      DialogHeight = 226
      ScreenName = "TaxReturn_Health.Editor"
      ScreenTitle = "Affordable Care Act"

      'Security Permissions
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.Disabled Then
        ' Only a Disabled permission denies access. When it does, no screen parts are built.
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
      Else

        Try

          ' Each part is created only if it is missing, so calling Initialise again reuses them
          ' and attaches no second set of handlers. Fields and BusinessLogic must exist before
          ' Controller, because Controller wires handlers to both.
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

        Catch scrEx As ScreenDataException

          SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)

        Catch ex As Exception

          SetAbortAndClose(ex)

        Finally

          If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
          End If

        End Try

      End If

    End Sub

    ''' <summary>
    ''' Apply initial permissions for any controls which do not require a data refresh
    ''' </summary>
    ''' <remarks>This is run once during configuration initialisation and NOT in code</remarks>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .HealthYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .HealthYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Show the screen object
    ''' </summary>
    Public Overrides Sub ShowScreen()

      'Ensure all data is refreshed
      WFSV.IsSuppressEvents = True
      ' The caches are cleared while IsSuppressEvents is set, and the flag is reset before Refresh
      ' so later events run normally.
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.HealthYNAnswerIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False at this point, so this Refresh always reloads the controls.
      ' Initial values are recorded after that.
      Refresh()
      ' Pressing Enter in the dialog triggers Save.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DataBinder.SetControlInitialValues()

      IsInitialised = True

    End Sub

    ''' <summary>
    ''' General refresh of screen data based on business rules
    ''' </summary>
    Public Overrides Sub Refresh()

      Try

        ' Controls are reloaded only when the screen is uninitialised, dirty or holds invalid
        ' data. Otherwise the current values stay.
        If (Not IsInitialised) OrElse
          (_dataBinder.IsDirty) OrElse
          (Not SCREENDATA.IsValid()) Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True
        ' The modal permissions are set first, then RefreshState sets the state layer and applies
        ' both.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
        _businessLogic.RefreshState()
        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch scrEx As ScreenDataException

        SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        ' Unlike the other handlers, reporting here also requires IsNotValidation.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Return the layout panel of the screen
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel

      Return _view.CreateScreen()

    End Function

    ''' <summary>
    ''' Perform any screen level Key processing.
    ''' </summary>
    ''' <remarks>This is called from within the MainForm.Keydown method</remarks>
    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    ''' <summary>
    ''' Default control selection, handles null controls
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

      ' Uses InitialControl when it is set, otherwise the first tab stop.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

    ''' <summary>
    ''' Return the next tab stop then mimics Screen.GetNextControl, added for grid enter processing
    ''' </summary>
    ''' <param name="currentControl">The control immediately before the one you want to return.</param>
    ''' <param name="isForward">true to search forward; false to search backward.</param>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean,
                                   Optional ByVal currentIndex As Integer = 0,
                                   Optional ByVal limit As Integer = 50) As Control

      ' Each step past a control without a tab stop adds one to the depth. With the default limit
      ' of 50, the 51st call returns Nothing.
      currentIndex += 1
      If currentIndex > limit Then

        ' NOTE: SHOULD NEVER COME HERE, except if stack is used up
        Return Nothing

      End If

      ' Nothing here means there is no further control, and it is returned as is.
      Dim activeControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      'If item found then ok


      If activeControl IsNot Nothing Then

        If Not activeControl.TabStop Then
          Return GetNextControl(activeControl, True, currentIndex, limit)
        End If

      End If

      Return activeControl

    End Function

    ''' <summary>
    ''' Select the next control on the screen.
    ''' </summary>
    ''' <param name="currentControl">The control immediately before the one you want to select.</param>
    ''' <param name="isForward">true to search forward; false to search backward.</param>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    ''' <summary>
    ''' Select the first control on the form
    ''' </summary>
    Friend Sub SelectFirstControl()

      ' Starting from the form itself selects its first tab stop.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      'Work around bug in Text selection when it selects the contents in a textbox as we Tab in.
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If

    End Sub

#End Region

  End Class

End Namespace
