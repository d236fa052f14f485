' Builds and runs the bank account details dialog for one tax return. Initialise checks the user's
' security group and then creates the collaborators in a fixed order: Fields, DataBinder,
' BusinessLogic, Controller, View. ShowScreen clears the cached screen data and calls Refresh.
' Refresh reloads controls through the DataBinder and then has BusinessLogic recompute permissions
' and state. Any exception in these steps is turned into an abort-and-close, which MainForm
' reports as a critical screen error.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_BankAccount.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration




  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
    IsInitialised = False
    ClearAbortAndClose()
    DialogWidth = 420
    DialogHeight = 313
    ScreenName = "TaxReturn_BankAccount.Editor"
    ScreenTitle = "Bank Account Details"
    'Check permission on security group
    If WFSV.CurrentUser.SecurityContext.GetPermissionType(TELRAREL.Common.SECURITYGROUPS.TDOSUBMISSIONS) = PermissionType.AccessDenied Then
      AccessDenied($"User has Access Denied permission for {TELRAREL.Common.SECURITYGROUPS.TDOSUBMISSIONS} Security Group")
      Exit Sub
    End If

    Try
      ' The Nothing checks make a repeated Initialise reuse existing objects, so the Controller
      ' does not attach its event handlers a second time.
      If _fields Is Nothing Then
        _fields = New Fields(Me)
      End If
      If _dataBinder Is Nothing Then
        _dataBinder = New DataBinder(Me)
      End If
      If _businessLogic Is Nothing Then
        _businessLogic = New BusinessLogic(Me)
      End If
      ' Controller must come after Fields and BusinessLogic, because its constructor reads both to
      ' attach handlers; created earlier, it would hit a null reference and abort the screen.
      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If
      If _view Is Nothing Then
        _view = New View(Me)
      End If

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' The check runs in Finally, so whichever catch set the abort flag, MainForm is told once.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  ''' <summary>
  ''' Each control that needs a permission applied is listed here explicitly, so a new control needs
  ''' its own line.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .USBankAccountNoTextBox.ControlPermissions.ApplyPermissionType()
      .USBankAccountNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .USBankAccountTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .USBankAccountTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .USBankRoutingNoTextBox.ControlPermissions.ApplyPermissionType()
      .USBankRoutingNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .USBankYNANswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .USBankYNANswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Property SpawnParameters As SpawnParameters
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False


  Friend ReadOnly Property Screen() As Object
    Get
      Return DialogForm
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

  Friend ReadOnly Property Fields() As Fields
    Get
      Return CType(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' True only when the focused control's Name is exactly "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      Return (Me.Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property

  Public Overrides Sub ShowScreen()
    ' The cached row and both combo lists are cleared with events suppressed, so the following
    ' Refresh reloads everything from the data layer.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.USBankAccountTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.USBankYNANswerIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = False
    ' IsInitialised is still False here from Initialise, so this first Refresh always reloads the
    ' controls.
    Refresh()
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DataBinder.SetControlInitialValues()
    ' Set only after the first load, so later Refresh calls reload only when the binder is dirty
    ' or the screen data is invalid.
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' For example, on first show IsInitialised is False, so the controls reload; on a later
      ' refresh with a clean binder and valid data, the current control values are kept.
      If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
        _dataBinder.RefreshControls()
      End If
      IsContentShowing = True

      _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FullScreenRefresh, Nothing)
      _businessLogic.RefreshState()


      SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' Unlike Initialise, the critical error is raised only when the abort is also flagged
      ' IsNotValidation.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function


  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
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
  ''' Walks the tab order from currentControl and skips controls whose TabStop is False by recursing
  ''' with a hop count. For example, if the next two controls have no tab stop, the third is
  ''' returned at hop 3. After 50 hops by default, or at the end of the order, it returns Nothing.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    Else
      Dim ctl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If Not ctl Is Nothing AndAlso ctl.TabStop = False Then
        Return GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
      End If
      Return ctl
    End If

  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' wrap:=True moves from the last tab stop back to the first.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab stop; a NonMaskedTextBox that receives
    ' focus then has its text selection reset.
    Screen.SelectNextControl(Screen, True, True, True, True)
    If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
  End Sub

End Class

''' <summary>
''' An immutable set of five flags that can be given values only through the constructor; a default
''' State has every flag False.
''' </summary>
Public Structure State

  Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, USBankYNANswerID_IsNotYes As Boolean)
    _Add = Add
    _Edit = Edit
    _IsNotValidNationality = IsNotValidNationality
    _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    _USBankYNANswerID_IsNotYes = USBankYNANswerID_IsNotYes
  End Sub

  Private _Add As Boolean
  Public ReadOnly Property Add As Boolean
    Get
      Return _Add
    End Get
  End Property

  Private _Edit As Boolean
  Public ReadOnly Property Edit As Boolean
    Get
      Return _Edit
    End Get
  End Property

  Private _IsNotValidNationality As Boolean
  Public ReadOnly Property IsNotValidNationality As Boolean
    Get
      Return _IsNotValidNationality
    End Get
  End Property

  Private _TaxReturnStatusID_IsFinal As Boolean
  Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Get
      Return _TaxReturnStatusID_IsFinal
    End Get
  End Property

  Private _USBankYNANswerID_IsNotYes As Boolean
  Public ReadOnly Property USBankYNANswerID_IsNotYes As Boolean
    Get
      Return _USBankYNANswerID_IsNotYes
    End Get
  End Property

End Structure
End Namespace
