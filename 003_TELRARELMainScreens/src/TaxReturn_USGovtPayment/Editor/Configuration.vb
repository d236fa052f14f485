Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.SystemForms
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ExtensionMethods
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_USGovtPayment.Editor
	''' <summary>
	''' Screen configuration for the US Government Payments dialog. It owns the Fields, DataBinder,
	''' BusinessLogic, Controller and View of one instance and drives Initialise, then ShowScreen,
	''' then Refresh.
	''' </summary>
	Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Level Variables "
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

#Region " Public Properties "

    Private _SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Set by Initialise. RefreshControls reads TaxReturnID from it on the first load, so it must
    ''' be assigned before Refresh runs.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Private _IsCloseOnSave As Boolean = True
    Friend Property IsCloseOnSave As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(value As Boolean)
        _IsCloseOnSave = value
      End Set
    End Property

    Private _IsResetOnSave As Boolean = False
    Friend Property IsResetOnSave As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(value As Boolean)
        _IsResetOnSave = value
      End Set
    End Property

    ''' <summary>
    ''' DialogForm is returned as Object, so the ActiveControl, GetNextControl and SelectNextControl
    ''' calls made through Screen are late bound and resolved at run time.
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

    ''' <summary>
    ''' Nothing until Initialise has created the Fields instance.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' True only when focus is on the control named "CancelButton", which is the name Fields gives
    ''' MainCancelButton.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

#End Region

#Region " Public Sub Initialise(ByVal spawnParameters As ISpawnParameters) "
    ''' <summary>
    ''' The first stage of instantiating a Screen
    ''' </summary>
    ''' <param name="spawnParameters"></param>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      ' set spawnParameters
      Me.SpawnParameters = spawnParameters

      ' not yet initialised
      IsInitialised = False

      ' clear cached exception screen
      ClearAbortAndClose()

      ' dialog dimensions for this screen
      DialogWidth = 420
      DialogHeight = 226

      ' set screen name
      ScreenName = "TaxReturn_USGovtPayment.Editor"
      ScreenTitle = "US Government Payments"

      ' access denied
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
        ' The permission check runs before any object is created, so on AccessDenied the fields,
        ' binder and logic stay Nothing and no data is loaded. Exit Sub leaves before the Try, so
        ' the Finally block's ScreenCriticalError call does not run for this case.
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      ' Creation order matters: the Controller constructor binds handlers through Fields and
      ' BusinessLogic, so both must exist before it. The Is Nothing guards keep existing objects
      ' when Initialise runs again.
      Try

        '-------------------------------------------------------------------
        ' Initialise must instantiate the main objects of this screen 
        ' from this point on, the screen is assumed to be VALID
        '-------------------------------------------------------------------
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch ex As ScreenDataException

        ' UI Exceptions
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        ' UNCAUGHT Exceptions
        SetAbortAndClose(ex)

      Finally

        '-------------------------------------------------------------------
        ' ShowScreen is never going to get called, unless the initial 
        ' SQL for the screen runs with no Exceptions.  Therefore, we 
        ' must handle the Screen Failing to initialise here.
        '------------------------------------------------------------------- 
        If IsAbortAndClose Then
          ' ShowScreen will not run after a failure here, so a failed construction is reported as
          ' critical at this point.
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub
#End Region

#Region " Public Sub ApplyInitialPermissions() "
    ''' <summary>
    ''' The first stage of disabling/hiding controls based on Security Level
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .USGovtPaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .USGovtPaymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With

    End Sub
#End Region

#Region " Public Sub ShowScreen() "
    ''' <summary>
    ''' The last stage of instantiating a Screen
    ''' </summary>
    Public Overrides Sub ShowScreen()

      ' initialise screen tooltips, cachitem etc
      WFSV.IsSuppressEvents = True

      ' SCREENDATA is a module, so its items are shared by every open instance of this editor.
      ' Clearing them here discards items left by an earlier instance and makes IsValid return
      ' False.
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.USGovtPaymentYNAnswerIDComboBox_CACHEITEM = Nothing

      ' Events are back on before Refresh; RefreshControls suppresses them itself while loading.
      ' IsInitialised must stay False through this Refresh so RefreshControls applies defaults and
      ' takes TaxReturnID from SpawnParameters, and is set True only afterwards.
      WFSV.IsSuppressEvents = False

      ' load screen data and set controls
      Refresh()

      ' set the default accept button
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      ' set defaults for screen controls
      DataBinder.SetControlInitialValues()

      ' screen is now initialised
      IsInitialised = True

    End Sub
#End Region

#Region " Public Overrides Sub Refresh() "

    ''' <summary>
    ''' Refresh the Screen after creation
    ''' </summary>
    Public Overrides Sub Refresh()

      ' ScreenDataException from LoadScreenData or from the Yes/No lookup load arrives here with
      ' its user message.
      Try

        '------------------------------------------------------------------------------------------
        ' Reload the screen IF we need to.  A SpawnClientReference may have been sent with dirty
        ' data, or (if never been initialised) the data will be yet to be loaded from the cache
        '------------------------------------------------------------------------------------------
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          ' OrElse means IsValid is called only when the screen is initialised and not dirty.
          ' IsValid may clear expired cache items as a side effect.
          _dataBinder.RefreshControls()
        End If

        ' Screen is now Showing (Visible and Enabled)
        IsContentShowing = True

        ' display the correct contents for the current screen context, based on 
        ' ui interaction type / control permissions / screen enabled state
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Show, Nothing)

        ' setup controls etc for the State
        _businessLogic.RefreshState()

        ' select initial control on screen
        SelectInitialControl()

        ' refresh cacheitem information if required (Base Screen Manipulators)
        If RENNONOR.IsRefreshMenuCount Then _
          MainForm.RefreshMenuItems()

      Catch ex As ScreenDataException

        ' UI Exceptions
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        ' UNCAUGHT Exceptions
        SetAbortAndClose(ex)

      Finally

        '-------------------------------------------------------------------
        ' If we fail validation, this screen continues as normal
        ' else set the screen as critical so the user can do nothing else
        '-------------------------------------------------------------------
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

      End Try

    End Sub

#End Region

    ''' <summary>
    ''' Valid only after a successful Initialise, which creates _view.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

#Region " Public Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs) "
    ''' <summary>
    ''' Handle any custom hotkeys for this screen 
    ''' </summary>
    ''' <param name="key"></param>
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub
#End Region

#Region "Selecting Controls"

#Region " Public Sub SelectInitialControl() "
    ''' <summary>
    ''' Select the first control on screen
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        '-------------------------------------------------------------------------
        ' Developer has set an initial control (that is not TabStop)
        '-------------------------------------------------------------------------
        InitialControl.Focus()
        InitialControl.Select()
      Else
        '-------------------------------------------------------------------------
        ' First control on screen
        '-------------------------------------------------------------------------
        SelectFirstControl()
      End If

    End Sub
#End Region

#Region " Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control "

    ''' <summary>
    ''' Walks the tab order from currentControl, skipping controls whose TabStop is False, by
    ''' recursion. currentIndex counts the steps. With the default limit of 50, the 51st call
    ''' returns Nothing, so a chain with no tab stop cannot recurse without end.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      ' Incremented before the limit test, so limit is the maximum number of lookups.
      currentIndex = currentIndex + 1

      '--------------------------------------------------------------------------------------
      ' Not found after limit reached, the current control does not have a valid parent window
      '--------------------------------------------------------------------------------------
      If currentIndex > limit Then Return Nothing

      ' Control.GetNextControl returns Nothing past the end of the tab order; it does not wrap.
      Dim newControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      '--------------------------------------------------------------------------------------
      ' TabStop must be set for this control to appear on the SelectNextControl list
      '--------------------------------------------------------------------------------------
      If newControl IsNot Nothing AndAlso Not newControl.TabStop Then
        '--------------------------------------------------------------------------------------
        ' Recursive search for next TabStop = True Control
        '--------------------------------------------------------------------------------------
        Return GetNextControl(currentControl:=newControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
      Else
        '--------------------------------------------------------------------------------------
        ' Either Nothing or currentControl.TabStop = True
        '--------------------------------------------------------------------------------------
        Return newControl
      End If

    End Function
#End Region

#Region " Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean) "
    ''' <summary>
    ''' Select the next control on the form
    ''' </summary>
    ''' <param name="currentControl"></param>
    ''' <param name="isForward"></param>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

      ' wrap:=True sends focus from the last tab stop back to the first. nested:=True includes
      ' controls inside child containers.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub
#End Region

#Region " Friend Sub SelectFirstControl() "
    ''' <summary>
    ''' Select the first contron on screen
    ''' </summary>
    Friend Sub SelectFirstControl()

      ' Passing the form itself as ctl starts the search before its first child, so the first tab
      ' stop receives focus.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' if we are in the select box (AutoSelect feature) select all text
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

    End Sub
#End Region

#End Region

  End Class

End Namespace
