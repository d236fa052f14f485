' Drives the non-US dividend income editor: Initialise checks the user's permission and creates
' the fields, custom methods, data binder, business logic, controller and view, handing each this
' instance. ShowScreen clears cached screen data and calls Refresh, then marks the screen
' initialised. Refresh reloads controls when needed and runs PostInitialise on the first pass. It
' then refreshes permissions, state and focus. Both Initialise and Refresh send any exception to
' SetAbortAndClose, and their Finally blocks report a critical error to MainForm once the abort
' flag is set.
Imports TELRAREL.Main.Screens.TaxDividend_NonUS.Editor
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces

Namespace TaxDividend_NonUS.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region "Field Declarations"

  ''' <summary>
  ''' Collaborators are created in Initialise only while still Nothing, so a repeated Initialise
  ''' keeps the existing instances.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
  Private _SpawnParameters As SpawnParameters
  Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
  Private _IsCloseOnSave As Boolean
  Private _IsResetOnSave As Boolean
#End Region '"Field Declarations"

#Region "New"

  ''' <summary>
  ''' Constructor
  ''' </summary>
  Public Sub New()
    ' By default a save closes the dialog rather than resetting it.
    IsCloseOnSave = True
    IsResetOnSave = False
  End Sub

#End Region

#Region "Property Declarations"

  Public Property SpawnParameters As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set
      _SpawnParameters = Value
    End Set
  End Property

  ''' <summary>
  ''' Holds the result of the last PostInitialise call, which Refresh inspects for a message.
  ''' </summary>
  Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(value As TELRAREL.Common.Structures.ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property

  Friend Property IsCloseOnSave As Boolean
    Get
      Return _IsCloseOnSave
    End Get
    Set
      _IsCloseOnSave = Value
    End Set
  End Property

  Friend Property IsResetOnSave As Boolean
    Get
      Return _IsResetOnSave
    End Get
    Set
      _IsResetOnSave = Value
    End Set
  End Property

  ''' <summary>
  ''' Declared without a type, so it is Object and calls on it such as ActiveControl and
  ''' GetNextControl are late-bound against DialogForm.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return Me.DialogForm
    End Get
  End Property

  ''' <summary>
  ''' Business logic class instance
  ''' </summary>
  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  ''' <summary>
  ''' Databinder class instance
  ''' </summary>
  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  ''' <summary>
  ''' Typed fields class instance
  ''' </summary>
  Friend Shadows ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property

  ''' <summary>
  ''' Determines whether the cancel button is active
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control's Name is exactly "CancelButton".
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  ''' <summary>
  ''' Custom methods class instance
  ''' </summary>
  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property
#End Region '"Property Declarations"

#Region "Initialise"

  '''<Summary>
  ''' The initialise method is responsible for optional user validation,
  ''' optional disposal of previous instances of the class, and initialising
  ''' the class and userinterface elements.
  ''' </Summary>
  '''<Remarks>
  ''' Can be launched from the menu or from the CRM screen.
  ''' Called immediately after the class is instantiated.
  ''' </Remarks>
  Public Overrides Sub Initialise(parameters As ISpawnParameters)
    Me.SpawnParameters = parameters
    ' Clearing this flag makes the next Refresh reload the controls and run PostInitialise.
    Me.IsInitialised = False
    ' Clears any abort state from an earlier run, so the Finally check below reflects only this
    ' call.
    Me.ClearAbortAndClose()
    Me.DialogWidth = 620
    Me.DialogHeight = 400

    Me.ScreenName = "TaxDividend_NonUS.Editor"
    Me.ScreenTitle = "Non-US Dividend Income"

    'Security Check
    If (Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then
      Me.AccessDenied(String.Format("User has Access Denied permission for {0} {1}", "TDO Submissions", "Security Group"))
      Exit Sub
    End If

    ' Fields and BusinessLogic must exist before the Controller, because its constructor
    ' subscribes BusinessLogic handlers to Fields events.
    Try
      If _fields Is Nothing Then
        _fields = New Editor.Fields(Me)
      End If
      If _customMethods Is Nothing Then
        _customMethods = New Editor.CustomMethods(Me)
      End If
      If _dataBinder Is Nothing Then
        _dataBinder = New Editor.DataBinder(Me)
      End If
      If _businessLogic Is Nothing Then
        _businessLogic = New Editor.BusinessLogic(Me)
      End If
      If _controller Is Nothing Then
        _controller = New Editor.Controller(Me)
      End If
      If _view Is Nothing Then
        _view = New Editor.View(Me)
      End If
      ' Runs only after every collaborator exists, so custom methods can reach any of them through
      ' the configuration.
      _customMethods.Initialise()

    Catch e As TELRAREL.Common.Structures.ScreenDataException
      Me.SetAbortAndClose(e)

    Catch ex As Exception
      Me.SetAbortAndClose(ex)

    Finally
      ' EP-946
      If Me.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

#End Region

#Region "Apply Permissions"

  ''' <summary>
  ''' Each input control and its label gets its own permission type applied, followed by the save
  ''' and delete buttons.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
      .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
      .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .DividendAmtTextBox.ControlPermissions.ApplyPermissionType()
      .DividendAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PayerNameTextBox.ControlPermissions.ApplyPermissionType()
      .PayerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PriorYearDividendAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
      .PriorYearDividendAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
      .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
      .TaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

#End Region

#Region "ShowScreen"

  Public Overrides Sub ShowScreen()
    ' The flag is raised only while the cached item and the three combo-box caches are cleared, so
    ' handlers that honour it stay quiet during the reset.
    Settings.WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing

    SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
    SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing

    Settings.WFSV.IsSuppressEvents = False

    ' IsInitialised is still False here, so this Refresh reloads the controls and runs
    ' PostInitialise; it is set True only at the end.
    Me.Refresh()
    ' Pressing Enter in the dialog triggers the save button.
    Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    _dataBinder.SetControlInitialValues()
    Me.IsInitialised = True
  End Sub

#End Region

#Region "Refresh"

  Public Overrides Sub Refresh()
    Try
      ' Controls reload on the first pass, when the binder is dirty or when screen data is
      ' invalid; a clean, valid, initialised screen skips the reload.
      If ((Not Me.IsInitialised) OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid)) Then
        _dataBinder.RefreshControls()
      End If
      Me.IsContentShowing = True

      If Not Me.IsInitialised Then
        ' A validation message is shown in an OK box and the screen closes through
        ' ValidateAndClose; any other message becomes a ScreenDataException, which the Catch below
        ' turns into an abort.
        CustomMethodResult = _customMethods.PostInitialise()
        If CustomMethodResult.HasMessage Then
          If CustomMethodResult.IsValidation Then
            Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
            Me.ValidateAndClose()
            Exit Sub
          Else
            Throw New TELRAREL.Common.Structures.ScreenDataException(CustomMethodResult)
          End If
        End If
      End If

      ' Permissions are refreshed before state, and focus is set last, once both have been
      ' applied.
      _businessLogic.Main_RefreshControlPermissions()
      _businessLogic.RefreshState()
      Me.SelectInitialControl()

      If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
    Catch e As TELRAREL.Common.Structures.ScreenDataException
      Me.SetAbortAndClose(e)
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
    Finally
      ' EP-946
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

#End Region

#Region "GetScreenView"

  Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
    ' Relies on Initialise having created _view.
    Return _view.CreateScreen()
  End Function

#End Region

#Region "KeyDown"

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    ' Key presses are handled entirely by the business logic.
    _businessLogic.KeyDown(key)
  End Sub

#End Region

#Region "SelectInitialControl"

  Public Overrides Sub SelectInitialControl()
    ' Prefers the configured initial control, otherwise the first tab stop on the form.
    If Not Me.InitialControl Is Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      Me.SelectFirstControl()
    End If
  End Sub

#End Region

#Region "SelectNextControl"

  ''' <summary>
  ''' Walks the form's tab order from currentControl and skips controls whose TabStop is False; each
  ''' step adds one to currentIndex, so with the defaults the 51st step returns Nothing. Every step
  ''' after the first moves forward whatever isForward was.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control
    currentIndex = currentIndex + 1
    If currentIndex > limit Then Return Nothing
    Dim targetControl As System.Windows.Forms.Control = Me.Screen.GetNextControl(ctl:=currentControl, [forward]:=isForward)
    If Not targetControl Is Nothing AndAlso Not targetControl.TabStop Then
      Return Me.GetNextControl(currentControl:=targetControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
    Else
      Return targetControl
    End If
  End Function

  Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
    ' Only tab stops are considered, child containers are searched and the search wraps at the end
    ' of the form.
    Me.Screen.SelectNextControl(ctl:=currentControl, [forward]:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects the first tab stop in order.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, [forward]:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    ' For a NonMaskedTextBox the selection is also reset once it receives focus.
    If TypeOf (Me.Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

End Class
End Namespace
