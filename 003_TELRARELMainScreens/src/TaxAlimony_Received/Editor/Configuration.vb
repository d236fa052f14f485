' Sets up and runs the alimony-received editor dialog. Initialise checks the security group
' permission, then builds the shared helper objects, passing each one this configuration so they
' can reach one another through its Friend properties. ShowScreen clears cached screen data, calls
' Refresh, and only then marks the screen initialised. That order makes the first Refresh do a
' full control refresh and run the post-initialise custom method. Failures in Initialise or
' Refresh go through SetAbortAndClose and are reported to the main form as a critical screen
' error.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxAlimony_Received.Editor

Partial Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  Public Property SpawnParameters As SpawnParameters

  Friend Property CustomMethodResult As ICustomMethodResult
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  ''' <summary>
  ''' DialogForm is returned as Object, so members used on Screen, such as ActiveControl,
  ''' GetNextControl and SelectNextControl, are resolved late-bound at run time.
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
      Return _fields
    End Get
  End Property

  ''' <summary>
  ''' The check is by control name only, so renaming the cancel button changes this result.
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

  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

    Me.SpawnParameters = spawnParameters

    ' IsInitialised is reset here so the next Refresh treats the screen as freshly opened.
    IsInitialised = False
    ClearAbortAndClose()
    DialogWidth = 420
    DialogHeight = 342

    ScreenName = "TaxAlimony_Received.Editor"
    ScreenTitle = "Alimony Received"

    ' Permissions
    Const securityGroupName As String = "TDO Submissions"
    ' A denied user leaves before the Try block, so no helper objects are created and the Finally
    ' reporting below does not run.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroupName) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied($"User has Access Denied permission for {securityGroupName} Security Group", "You do not have permission to access to this screen", NameOf(Initialise))
      Exit Sub
    End If

    Try

      ' Each helper is created only once, so a repeated Initialise keeps the existing instances
      ' and their event wiring. Order matters: the Controller constructor reads Fields and
      ' BusinessLogic to attach handlers, so both must exist before it is built.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      ' Custom initialisation runs only after every helper exists.
      _customMethods.Initialise()

    Catch ex As ScreenDataException
      ' A ScreenDataException passes its parameter text and user-facing message to the abort. Any
      ' other exception aborts with the exception alone.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' ClearAbortAndClose earlier in Initialise reset the abort flag, so only a failure in this
      ' Try block triggers the critical error.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()

    ' Permissions are applied to each data control and its label, and to the save and delete
    ' buttons. The cancel button is left out.
    With Fields
      .AgreementDateDatePicker.ControlPermissions.ApplyPermissionType()
      .AgreementDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .AlimonyAmtTextBox.ControlPermissions.ApplyPermissionType()
      .AlimonyAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
      .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .PriorYearAlimonyAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
      .PriorYearAlimonyAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
      .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

  Public Overrides Sub ShowScreen()

    'Don't fire events from ThisScreenData.  Command items will be set to nothing in refresh.CacheItem.GetFilteredItems()
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
    SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
    ' Events are re-enabled before Refresh, so changes made while refreshing raise their handlers
    ' normally.
    WFSV.IsSuppressEvents = False

    Refresh()

    ' Pressing Enter in the dialog clicks the save button.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

    'Set Initial Control values
    DataBinder.SetControlInitialValues()

    ' IsInitialised is set last, so the Refresh call above ran its first-time branch.
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try
      ' Controls are reloaded when the screen is first shown, when the binder is dirty, or when
      ' the screen data is not valid. Otherwise the current values are kept.
      If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then
        _dataBinder.RefreshControls()
      End If

      IsContentShowing = True

      If IsInitialised = False Then

        CustomMethodResult = _customMethods.PostInitialise()

        ' Check for a validation or error
        If CustomMethodResult.HasMessage Then
          ' A validation message is shown and the dialog is closed before permissions are applied.
          ' Any other message becomes a ScreenDataException, which the Catch below turns into an
          ' abort.
          If CustomMethodResult.IsValidation Then
            MessageBoxHelper.ShowOK(CustomMethodResult.Message)
            ValidateAndClose()
            Exit Sub
          Else
            Throw New ScreenDataException(CustomMethodResult)
          End If
        End If

      End If

      'Set Control Permissions
      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Normal)

      ' State is refreshed after permissions, so it sees the updated control permissions.
      _businessLogic.RefreshState()

      SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' A validation close does not count as a critical error.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Function GetScreenView() As LayoutPanel

    Return _view.CreateScreen

  End Function

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus
      InitialControl.Select
    Else
      SelectFirstControl()
    End If
  End Sub

  ''' <summary>
  ''' Walks the tab order recursively and skips controls whose TabStop is False. currentIndex counts
  ''' the steps. For example, with the defaults and no tab-stop controls, the 51st call has index
  ''' 51, which is above 50, and returns Nothing instead of recursing forever.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    End If
    Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
    If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
      Return GetNextControl(nextControl, True, currentIndex, limit)
    End If
    Return nextControl
  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' The arguments restrict the move to tab stops, include nested controls, and wrap around at
    ' the end.
    Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab-stop control.
    Screen.SelectNextControl(Screen, True, True, True, True)
    If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
  End Sub

End Class

''' <summary>
''' An immutable set of flags describing the editing situation. Every value is fixed by the
''' constructor.
''' </summary>
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasProformaData As Boolean
  Public ReadOnly Property InclSpouse_IsNo As Boolean
  Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
  Public ReadOnly Property VersionNoEquals1 As Boolean

  Public Sub New(Add As Boolean, Edit As Boolean, HasProformaData As Boolean, InclSpouse_IsNo As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNoEquals1 As Boolean)
    Me.Add = Add
    Me.Edit = Edit
    Me.HasProformaData = HasProformaData
    Me.InclSpouse_IsNo = InclSpouse_IsNo
    Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    Me.VersionNoEquals1 = VersionNoEquals1

  End Sub
End Structure

End Namespace
