' Sets up and runs the Client Extension Type editor screen. Initialise first checks the user's
' permission on the "Extensions" security group, then creates the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View helpers, handing each this object so they can
' reach one another through its properties. ShowScreen clears cached screen data, calls Refresh,
' makes Save the default button, sets the controls' initial values and only then marks the screen
' initialised. Refresh reloads the controls when needed and reapplies permissions, state and
' focus. Errors raised during Initialise or Refresh go to SetAbortAndClose and are reported to the
' main form as a critical screen error.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.MaskedTextBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports Telerik.WinControls.UI
Namespace ClientExtensionType.Editor

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Configuration for Client Extension Type 
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Members "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#Region " Spawn Parameters "
    Private _SpawnParameters As SpawnParameters
#End Region

#Region " Custom Method Result "
    Private _CustomMethodResult As Common.Structures.ICustomMethodResult
#End Region

#Region " IsCloseOnSave "
    Private _IsCloseOnSave As Boolean
#End Region

#Region " IsResetOnSave "
    Private _IsResetOnSave As Boolean
#End Region

#End Region

#Region " Constructors "

    Public Sub New()
      ' By default the screen closes after a save and is not reset for another entry.
      Me.IsCloseOnSave = True
      Me.IsResetOnSave = False
    End Sub

#End Region

#Region " Public Properties "
    ''' <summary>
    ''' SpawnParameters
    ''' </summary>
    ''' <value>SpawnParameters</value>
    ''' <returns>SpawnParameters</returns>
    Public Property SpawnParameters() As SpawnParameters
      Get
        Return Me._SpawnParameters
      End Get
      Set(ByVal value As SpawnParameters)
        Me._SpawnParameters = value
      End Set
    End Property
#End Region

#Region " Friend Properties "

    ''' <summary>
    ''' CustomMethodResult
    ''' </summary>
    ''' <value>CustomMethodResult</value>
    ''' <returns>ICustomMethodResult</returns>
    Friend Property CustomMethodResult() As ICustomMethodResult
      Get
        Return Me._CustomMethodResult
      End Get
      Set(ByVal value As ICustomMethodResult)
        Me._CustomMethodResult = value
      End Set
    End Property

    ''' <summary>
    ''' IsCloseOnSave
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    Friend Property IsCloseOnSave() As Boolean
      Get
        Return Me._IsCloseOnSave
      End Get
      Set(ByVal value As Boolean)
        Me._IsCloseOnSave = value
      End Set
    End Property

    ''' <summary>
    ''' IsResetOnSave
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    Friend Property IsResetOnSave() As Boolean
      Get
        Return Me._IsResetOnSave
      End Get
      Set(ByVal value As Boolean)
        Me._IsResetOnSave = value
      End Set
    End Property

    ''' <summary>
    ''' Typed as Object, so the members called on it below, such as ActiveControl, GetNextControl
    ''' and SelectNextControl, are bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return Me.DialogForm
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

    ''' <summary>
    ''' Shadows the base Fields so callers get the editor's own Fields type. It returns Nothing
    ''' until Initialise has created it.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields() As Fields
      Get
        Return DirectCast(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        ' The check is by control name only. If no control has focus, ActiveControl is Nothing and
        ' reading its Name throws.
        Return (Me.Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region " Public Methods "

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' DirectCast throws if the caller passes spawn parameters of a different type.
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

      IsInitialised = False
      ' Clears any abort left over from an earlier run, so the Finally block below reacts only to
      ' failures from this call.
      ClearAbortAndClose()

      DialogWidth = 520
      DialogHeight = 400

      ScreenName = "ClientExtensionType.Editor"
      ScreenTitle = "Client Extension Type"

      ' Runs before any helper is created, so a denied user leaves the screen with no Fields,
      ' BusinessLogic or other helpers.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Extensions", False) = Security.PermissionType.Denied Then

        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Extensions"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub

      End If

      Try

        ' Each helper is created only once, so a repeated Initialise reuses them and reruns only
        ' CustomMethods.Initialise. The order matters: Controller's constructor reads Fields and
        ' BusinessLogic to attach its handlers, so both must exist before it is built.
        If _fields Is Nothing Then _fields = New Fields(Me)

        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

        If _controller Is Nothing Then _controller = New Controller(Me)

        If _view Is Nothing Then _view = New View(Me)

        _customMethods.Initialise()

      Catch dataEx As ScreenDataException

        ' A ScreenDataException carries its own parameter text and a user-facing message, and both
        ' are passed on to the abort.
        SetAbortAndClose( _
        dataEx, _
        dataEx.Message, _
        dataEx.ParameterText, _
        dataEx.UserErrorMessage)
      Catch ex As Exception

        SetAbortAndClose(ex)
      Finally

        ' Finally also runs on success, but the main form is told only when an abort was set.
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)

      End Try

    End Sub

    ''' <summary>
    ''' ApplyInitialPermissions
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      ' Applies permissions to every data entry control and its label, and to the Save and Delete
      ' buttons. The Cancel button is not included.
      With Me.Fields

        .ExtensionDateDatePicker.ControlPermissions.ApplyPermissionType()
        .ExtensionDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .ExtensionStatusIDComboBox.ControlPermissions.ApplyPermissionType()
        .ExtensionStatusIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .TaxYearTextBox.ControlPermissions.ApplyPermissionType()
        .TaxYearTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ExtensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .ExtensionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .TaxAuthorityNameTextBox.ControlPermissions.ApplyPermissionType()
        .TaxAuthorityNameTextBox_Label.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' Events are suppressed only while the cached items are cleared, and turned back on before
      ' Refresh runs.
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      SCREENDATA.ExtensionStatusIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM = Nothing

      WFSV.IsSuppressEvents = False

      ' On the first show IsInitialised is still False, because Initialise set it so. Refresh's
      ' condition is therefore true and the controls are always reloaded, whatever IsDirty or
      ' IsValid return.
      Refresh()

      ' Pressing Enter on the form triggers the Save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      DataBinder.SetControlInitialValues()

      ' Set last, so later Refresh calls skip reloading unless the data is dirty or invalid.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
      Try

        ' OrElse stops at the first true test, so SCREENDATA.IsValid runs only when the screen is
        ' initialised and the binder is not dirty.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

          _dataBinder.RefreshControls()

        End If

        IsContentShowing = True

        ' Permissions are recalculated as a screen-load interaction with no source control.
        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ScreenLoad, Nothing)

        _businessLogic.RefreshState()

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

      Catch dataEx As ScreenDataException

        SetAbortAndClose( _
         dataEx, _
         dataEx.Message, _
         dataEx.ParameterText, _
         dataEx.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        ' Unlike Initialise, the critical error is reported here only when IsNotValidation is also
        ' true.
        If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)

      End Try
    End Sub

    Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel

      Return _view.CreateScreen

    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()

      ' An explicitly chosen initial control takes priority. Otherwise focus goes to the first tab
      ' stop.
      If InitialControl IsNot Nothing Then

        InitialControl.Focus()
        InitialControl.Select()

      Else

        SelectFirstControl()

      End If

    End Sub

    ''' <summary>
    ''' Walks the tab order recursively and skips candidates whose TabStop is False. currentIndex
    ''' counts the steps taken, so the walk cannot loop forever. With the defaults, the first call
    ''' raises the count to 1, and if every candidate lacks a tab stop the 51st call exceeds the
    ''' limit of 50 and returns Nothing. It also returns Nothing when the form has no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

      Dim ctlCandidate As Control

      currentIndex += 1

      If currentIndex > limit Then Return Nothing

      ctlCandidate = Screen.GetNextControl(currentControl, isForward)

      If ctlCandidate IsNot Nothing AndAlso (ctlCandidate.TabStop = False) Then

        Return GetNextControl(ctlCandidate, isForward, currentIndex, limit)

      Else

        Return ctlCandidate

      End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

      ' The three True arguments limit the search to tab stops, include nested controls and wrap
      ' around at the end of the tab order.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself with wrap enabled selects the first tab stop on the screen.
      Me.Screen.SelectNextControl(Screen, True, True, True, True)

      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
    End Sub

#End Region

  End Class

End Namespace
