' Sets up and runs a capital-gain property editor screen for a tax return. Initialise checks the
' user's permission, then builds the Fields, CustomMethods, DataBinder, BusinessLogic, Controller
' and View objects, each given this configuration. ShowScreen clears cached screen data and the
' grid, then calls Refresh. Refresh rebinds controls when needed, refreshes the grids, permissions
' and state, and focuses a starting control. Errors in Initialise or Refresh go to
' SetAbortAndClose and are reported through MainForm.ScreenCriticalError. State holds a fixed set
' of flags that are set once in its constructor.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_CapitalGainProperty.Editor

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  ''' <summary>
  ''' Each collaborator is created in Initialise only while it is still Nothing, so running
  ''' Initialise again keeps the existing instances and their event wiring.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
' custom-field-variables-start
  Private _SpawnParameters As SpawnParameters
  Private _CustomMethodResult As Common.Structures.ICustomMethodResult
' custom-field-variables-end
  Private _IsCloseOnSave As Boolean = False
  Private _IsResetOnSave As Boolean = False

  Public Property SpawnParameters As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set
      _SpawnParameters = Value
    End Set
  End Property

  Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set
      _CustomMethodResult = Value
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
  ''' Declared without a type, so the property is Object and callers such as GetNextControl resolve
  ''' DialogForm members through late binding at run time.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return Me.DialogForm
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

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    Me.SpawnParameters = spawnParameters
    ' Setting this flag to False makes the first Refresh after Initialise always call
    ' RefreshControls.
    IsInitialised = False
    ClearAbortAndClose()

    DialogWidth = 1520
    DialogHeight = 525

    ScreenName = "TaxReturn_CapitalGainProperty.Editor"
    ScreenTitle = "Real Property Capital Gains"

    ' The permission check runs before any collaborator is built, so a denied user returns with
    ' all of them still unset.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType(Constants.ModuleNames.TDOSubmissions, False) = WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", Constants.ModuleNames.TDOSubmissions), "You do not have permission to access to this screen", "Initialise")
      Return
    End If

    Try
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      ' The Controller constructor attaches handlers to Fields and BusinessLogic, so both must
      ' already exist at this point.
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)
'      'CustomInitialise-start
      _customMethods.Initialise()
'      'CustomInitialise-end
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      ' A ScreenDataException also passes its parameter text and user message, while any other
      ' exception passes only the exception itself.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Return
    Catch ex As Exception
      SetAbortAndClose(ex)
      Return
    Finally
      ' Finally runs even after the Returns above, so any abort set during construction is
      ' reported once. ClearAbortAndClose at the start keeps an earlier abort from being reported
      ' again.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()

    With Fields
      .CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .CapitalGainPropertyYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .Main_AddTaxCapitalGainPropertyButton.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

  Public Overrides Sub ShowScreen()

    ' Events are suppressed while the cache and grid are cleared, so handlers such as the combo
    ' box's SelectedValueChanged do not react to the clearing.
    Settings.WFSV.IsSuppressEvents = True

    ' clear cached data
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM = Nothing
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()
' clear-cache-data-start
' clear-cache-data-end

    Settings.WFSV.IsSuppressEvents = False

    Refresh()

    ' Pressing Enter in the dialog clicks the save button.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

    DataBinder.SetControlInitialValues()

    IsCloseOnSave = False
    ' IsInitialised becomes True only after Refresh, so the Refresh called from ShowScreen still
    ' rebinds the controls.
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try
    ' Controls are rebound on the first show, when there are unsaved edits, or when the cached
    ' screen data is no longer valid.
    If (Not IsInitialised) OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid) Then
      _dataBinder.RefreshControls()
    End If

    IsContentShowing = True
    If IsContentShowing Then
      _businessLogic.RefreshGrids_MainTab(Me, Nothing)
    End If

    If IsAbortAndClose Then
      ' User selected to close an unsaved document window from the
      ' Global Check Window.  We don't need to refresh the screen anymore.  
      Return
    End If

    _businessLogic.Main_RefreshControlPermissions(TELRAREL.Main.Constants.UserInteractionType.Refresh, Nothing)

    _businessLogic.RefreshState()

    SelectInitialControl()

    ' The main form's menu items are refreshed only when the RENNONOR.IsRefreshMenuCount flag is
    ' set.
    If RENNONOR.IsRefreshMenuCount Then
      MainForm.RefreshMenuItems()
    End If

    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Return
   Catch ex As Exception
      SetAbortAndClose(ex)
      Return
   Finally
      ' Unlike Initialise, an abort here is reported only when IsNotValidation is also True.
      If IsAbortAndClose AndAlso IsNotValidation Then
         MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

    Return _view.CreateScreen()

  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)

    _businessLogic.KeyDown(key)

  End Sub

  Public Overrides Sub SelectInitialControl()

    If InitialControl IsNot Nothing Then
' editor-screen-initial-control-start
      InitialControl.Focus()
      InitialControl.Select()
' editor-screen-initial-control-end
    Else
      SelectFirstControl()
    End If

  End Sub

  ''' <summary>
  ''' Returns the next control that has TabStop True, skipping controls that have it False. After
  ''' the first step, skipped controls are always walked forward, whatever isForward was. For
  ''' example, with the defaults the first call raises currentIndex to 1. If the form keeps
  ''' returning non-tab-stop controls, the 51st nested call exceeds the limit of 50 and returns
  ''' Nothing.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

    ' it is assumed that currentControl.tabStop = True in efforts to increase performance.

    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim result As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    If result IsNot Nothing AndAlso result.TabStop = False Then
      Return GetNextControl(result, True, currentIndex, limit)  'only look forward because offset is 1 based not 0 based.
    End If

    Return result

  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' wrap:=True moves selection from the last tab stop back to the first one instead of stopping.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()

    ' Starting from the form itself selects its first tab-stop control. A NonMaskedTextBox that
    ' gets focus this way has its selection reset.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If

  End Sub

End Class

Public Structure State
#Region "Public Constructors"
  Public Sub New(Add As Boolean, CapitalGainPropertyYNAnswerID_IsNotYes As Boolean, Edit As Boolean, HasNoTaxCapitalGainProperty As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
    Me.Add = Add
    Me.CapitalGainPropertyYNAnswerID_IsNotYes = CapitalGainPropertyYNAnswerID_IsNotYes
    Me.Edit = Edit
    Me.HasNoTaxCapitalGainProperty = HasNoTaxCapitalGainProperty
    Me.IsNotValidNationality = IsNotValidNationality
    Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
  End Sub
#End Region

#Region "Public Properties"
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property CapitalGainPropertyYNAnswerID_IsNotYes As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasNoTaxCapitalGainProperty As Boolean
  Public ReadOnly Property IsNotValidNationality As Boolean
  Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
#End Region
End Structure
End Namespace
