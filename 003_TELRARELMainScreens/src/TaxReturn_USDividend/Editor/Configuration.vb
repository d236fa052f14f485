' Sets up and drives a dialog screen for editing US dividend income. Initialise checks the user's
' permission on the TDO_SUBMISSIONS security group, sizes and titles the dialog, then builds the
' collaborating tiers (fields, custom methods, data binder, business logic, controller, view),
' each handed this instance so they share its properties. ShowScreen clears cached screen data and
' the grid, then Refresh rebinds controls where needed, reloads grids, applies permissions and
' state, and focuses a starting control. Exceptions in Initialise or Refresh become an
' abort-and-close state that is reported to MainForm.
Imports Microsoft.VisualBasic
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_USDividend.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Instance Objects "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Private _customMethods As CustomMethods

#End Region

#Region " Instance Variables "

    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As ICustomMethodResult
    Private _IsCloseOnSave As Boolean
    Private _IsResetOnSave As Boolean

#End Region

    ''' <summary>
    ''' Both save flags start False, and ShowScreen sets IsCloseOnSave back to False on every
    ''' showing.
    ''' </summary>
    Public Sub New()
      IsCloseOnSave = False
      IsResetOnSave = False
    End Sub

#Region " Properties " 'Shared instance vars and properties accessible by this and other tiers

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Friend Property CustomMethodResult As ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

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
    ''' This returns DialogForm and is what the focus and navigation helpers below work against.
    ''' </summary>
    Friend ReadOnly Property Screen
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

    ''' <summary>
    ''' This is True only when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region "Base Form"

    ''' <summary>
    ''' When access is denied, the method returns before any tier is created, so the rest of the
    ''' screen has no fields or logic to work with.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters)

      SpawnParameters = spawnParams
      ' Clearing IsInitialised forces Refresh to rebind the controls until ShowScreen completes
      ' again.
      IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 820
      DialogHeight = 554
      ScreenName = "TaxReturn_USDividend.Editor"
      ScreenTitle = "US Dividend Income"

      'VerifySecurityContext
      If WFSV.CurrentUser.SecurityContext.GetPermissionType(Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS) = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS))
        Exit Sub
      End If

      ' Each tier is created only when it is still Nothing, so a repeated Initialise reuses the
      ' existing ones. The order matters: the Controller constructor attaches handlers to Fields
      ' and BusinessLogic, so both must exist first, and CustomMethods.Initialise runs only after
      ' every tier is built.
      Try
        'instantiate class instances first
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

        _customMethods.Initialise()

      Catch ex As ScreenDataException
        ' The parameter text and user-facing message carried by ScreenDataException are passed
        ' through to the abort state.
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' This runs whether the abort came from an exception here or from an earlier failure, such
        ' as AccessDenied.
        If IsAbortAndClose Then
          'ProcessAbortAndClose is allowed at any time by the Framework, thus always dispatched to the MainForm
          'which will then always method ProcessCriticalError on this class instance where we do our logging there
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Permissions are applied to both combo boxes, their labels, the add button and the save
    ''' button.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .USDividendForm1099AnswerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .USDividendForm1099AnswerTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .USDividendYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .USDividendYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .Main_AddTaxDividend_USButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()

      ' Events are suppressed while the caches and grid are cleared, so handlers such as
      ' SelectedValueChanged do not react to the reset. They are re-enabled before Refresh runs.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.USDividendForm1099AnswerTypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.USDividendYNAnswerIDComboBox_CACHEITEM = Nothing

      Grid_DATA.CacheItem = Nothing

      Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      Refresh()

      ' Pressing Enter in the dialog triggers the save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      _dataBinder.SetControlInitialValues()

      IsCloseOnSave = False
      ' From here on, Refresh rebinds controls only when the binder is dirty or the screen data is
      ' invalid.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try
        ' For example, after ShowScreen has run, with a clean binder and valid data, the controls
        ' keep their current values and only the grids and permissions are refreshed.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If
        IsContentShowing = True
        If IsContentShowing Then
          _businessLogic.RefreshGrids_MainTab()
        End If

        ' This stops before permissions and state are applied if the grid refresh has already put
        ' the screen into abort.
        If IsAbortAndClose Then Exit Sub

        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Click)

        'this can set this screen into a failed state
        _businessLogic.RefreshState() 'state includes (IsEditState, IsAddState, etc ...)

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Unlike Initialise, the failure is reported to MainForm only when IsNotValidation also
        ' holds.
        If IsAbortAndClose AndAlso IsNotValidation Then
          'ProcessAbortAndClose is allowed at any time by the Framework, thus always dispatched to the MainForm
          'which will then always method ProcessCriticalError on this class instance where we do our logging there
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

    ''' <summary>
    ''' This skips controls with TabStop False by recursing from each one it finds. For example,
    ''' with the default limit of 50, the first call raises currentIndex to 1 and each recursion
    ''' adds 1, so the 51st call returns Nothing. It also returns Nothing when Screen has no next
    ''' control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      currentIndex += 1

      'protection against infinite recursion where all controls are set tabstop false
      If currentIndex > limit Then Return Nothing

      Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      End If

      Return nextControl

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' The three True arguments limit the search to tab stops, include nested controls and wrap
      ' around at the end.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()

      ' Starting from Screen itself selects its first tab-stop control. A text box landed on this
      ' way then has its selection reset.
      Screen.SelectNextControl(Screen, True, True, True, True)
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

    End Sub

#End Region

  End Class

End Namespace
