' Sets up and runs one editor dialog. Initialise checks the "TDO Submissions" security group, then
' creates the screen's helper objects in a fixed order, passing each this configuration, and runs
' custom initialisation. ShowScreen clears the screen's cached data and calls Refresh, then sets
' the Enter-key button and the initial control values, and marks the screen as initialised.
' Refresh reloads the controls when needed. On its first pass only, it also runs post-initialise
' custom logic, and on every pass it refreshes permissions, state and focus. Exceptions in
' Initialise or Refresh become an abort-and-close that is reported to the main form.
Option Explicit On
Option Infer Off

Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Semantic
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers

Imports SCREENDATA = TELRAREL.Main.CacheData.TaxReturn_Start
Imports ACV = TELRAREL.Common.Constants

Namespace TaxReturn_Start.Editor
Public Class Configuration

  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  Public Property SpawnParameters As SpawnParameters
  Friend Property CustomMethodResult As ICustomMethodResult
  ''' <summary>
  ''' Defaults: close after a save, and do not reset.
  ''' </summary>
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  Friend ReadOnly Property Screen() As [Object]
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

  Friend Shadows ReadOnly Property Fields() As Fields
    Get
      ' _fields is held by the base class and cast here to this screen's Fields type, so every
      ' caller gets the screen-specific members.
      Return DirectCast(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      ' Matches on the focused control's Name, so it depends on that name being exactly
      ' "CancelButton".
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods() As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#Region " Public Methods "
  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
    ' CType throws if the caller passes any other ISpawnParameters implementation, and this
    ' happens before the Try below.
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
    ' Cleared so that the next Refresh treats itself as the first pass, reloading the controls and
    ' running PostInitialise.
    Me.IsInitialised = False
    Me.ClearAbortAndClose()

    ' Set defaults
    Me.DialogWidth = 420
    Me.DialogHeight = 458
    Me.ScreenName = "TaxReturn_Start.Editor"
    Me.ScreenTitle = "Tax Year & Country"

    ' Security Check
    If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
      Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
      ' Leaves before any helper is built, so Fields, BusinessLogic and the rest stay Nothing.
      Exit Sub
    End If

    Try
      ' Each helper is created only if it is missing, so calling Initialise again reuses the
      ' existing instances.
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
      ' Must come after Fields and BusinessLogic, because the Controller constructor reads both to
      ' wire up its event handlers.
      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If

      If _view Is Nothing Then
        _view = New View(Me)
      End If


      ' Runs only once every helper exists, since custom methods may reach any of them through
      ' this configuration.
      _customMethods.Initialise()
    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
    Finally
      ' Both catch branches set the abort flag, so any failure here is reported as a critical
      ' error. No validation check is made here, unlike in Refresh.
      If Me.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .ClientIDSelector.ControlPermissions.ApplyPermissionType()
      .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
      .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
      .CompositeValidateSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
      .CompositeValidateSocialSecurityNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ConsentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .ConsentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CopyFromYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .CopyFromYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
      .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ProformaYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .ProformaYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ValidateBirthDateDatePicker.ControlPermissions.ApplyPermissionType()
      .ValidateBirthDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .FromTaxReturnIDComboBox.ControlPermissions.ApplyPermissionType()
      .FromTaxReturnIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .TaxYearComboBox.ControlPermissions.ApplyPermissionType()
      .TaxYearComboBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

#Region " Show Screen "
  Public Overrides Sub ShowScreen()
    ' Events are suppressed while the cached screen data and the combo box cache items are
    ' cleared. They are turned back on before Refresh, so the reload runs with events live.
    Settings.WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.ConsentYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CopyFromYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ProformaYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM = Nothing
    SCREENDATA.TaxYearComboBox_CACHEITEM = Nothing

    Settings.WFSV.IsSuppressEvents = False
    ' IsInitialised is still False at this point, so this Refresh always reloads the controls and
    ' runs PostInitialise.
    Me.Refresh()

    ' Pressing Enter in the dialog clicks the main save button.
    DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

    Me.DataBinder.SetControlInitialValues()

    ' Set only after Refresh, so later Refresh calls skip the first-pass work.
    Me.IsInitialised = True
  End Sub
#End Region

#Region " Refresh "
  Public Overrides Sub Refresh()
    Try
      ' OrElse short-circuits. Controls are reloaded on the first pass, when the binder is dirty,
      ' or when the cached data is no longer valid; otherwise the current values are kept.
      If Me.IsInitialised = False _
      OrElse _dataBinder.IsDirty _
      OrElse SCREENDATA.IsValid() = False Then
        _dataBinder.RefreshControls()
      End If

      ' Mark content as showing.
      ' Needed so custom methods can access control values.
      Me.IsContentShowing = True

      If Not Me.IsInitialised Then
        Me.CustomMethodResult = _customMethods.PostInitialise()
        ' A validation message is shown to the user and the screen closes normally. Any other
        ' message is thrown as a ScreenDataException, which the catch below turns into an abort.
        ' Exit Sub still runs the Finally block.
        If Me.CustomMethodResult.HasMessage Then
          If Me.CustomMethodResult.IsValidation Then
            MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
            Me.ValidateAndClose()
            Exit Sub
          Else
            Throw New ScreenDataException(Me.CustomMethodResult)
          End If
        End If
      End If


      ' Runs after IsContentShowing is set, so permission rules can read control values.
      Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.ProgrammaticUpdate, Nothing)

      Me._businessLogic.RefreshState()

      Me.SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then
        My.Forms.MainForm.RefreshMenuItems()
      End If

    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
    Finally
      ' Unlike Initialise, a validation abort is not escalated to a critical error here.
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub


#End Region

  Public Overrides Function GetScreenView() As LayoutPanel
    Return Me._view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    Me._businessLogic.KeyDown(key)
  End Sub

#End Region

  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      Me.SelectFirstControl()
    End If
  End Sub

  ''' <summary>
  ''' Walks the tab order and recursively skips controls that are not tab stops. currentIndex counts
  ''' the steps, and once it passes limit the walk returns Nothing. With the defaults, the first
  ''' call makes it 1 and the 51st step returns Nothing.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    End If
    ' The screen's GetNextControl returns Nothing when there is no next control, and that Nothing
    ' is passed straight back.
    Dim ctl As Control = CType(Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
    If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
      Return GetNextControl(ctl, True, currentIndex, limit)
    Else
      Return ctl
    End If
  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Only tab stops are considered, nested containers are searched, and the search wraps around
    ' at the end.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the screen itself selects its first tab-stop control. A NonMaskedTextBox then
    ' has its selection reset.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf (Me.Screen.ActiveControl) Is NonMaskedTextBox Then
      DirectCast(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End If
  End Sub

End Class

End Namespace
