' Runs the IRA contribution editor screen and owns the sub-modules that share its state.
' Initialise checks the user's permission, then builds Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View, each given this object as its back-reference. ShowScreen
' clears the shared SCREENDATA cache items and calls Refresh while IsInitialised is still False,
' so the first Refresh reloads the controls and runs PostInitialise once; only after that is
' IsInitialised set. Errors from each stage go through SetAbortAndClose and are then reported to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace TaxIRAContribution.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"
    ''' <summary>
    ''' Created only in Initialise, and only if still Nothing, so a repeated Initialise reuses the
    ''' existing instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
    Private _IsCloseOnSave As Boolean = True
    Private _IsResetOnSave As Boolean = False
#End Region

#Region "Properties"
    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Friend Property CustomMethodResult() As TELRAREL.Common.Structures.ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(ByVal value As TELRAREL.Common.Structures.ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

    Friend Property IsCloseOnSave() As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(ByVal value As Boolean)
        _IsCloseOnSave = value
      End Set
    End Property


    Friend Property IsResetOnSave() As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(ByVal value As Boolean)
        _IsResetOnSave = value
      End Set
    End Property


    ''' <summary>
    ''' Declared without a type, so it is Object and calls through it such as ActiveControl and
    ''' GetNextControl are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return Me.DialogForm
      End Get
    End Property

#Region "Sub Modules"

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
        Return _fields
      End Get
    End Property


    ''' <summary>
    ''' True only when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property


    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property


#End Region

#End Region

#Region "Methods"


    ''' <summary>
    ''' Resets IsInitialised and the abort flag first so that the next Refresh takes the first-time
    ''' path again.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      Me.IsInitialised = False
      Me.ClearAbortAndClose()
      Me.DialogWidth = 620
      Me.DialogHeight = 313
      Me.ScreenName = "TaxIRAContribution.Editor"
      Me.ScreenTitle = "IRA Contribution"

      ' The permission check runs before any sub-module is created; on AccessDenied the method
      ' returns with no modules built.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
        Return
      End If

      Try

        ' Order matters: the Controller constructor reads Fields and BusinessLogic to attach its
        ' handlers, so both must exist before it runs. The Is Nothing guards also keep a second
        ' Initialise from attaching the handlers twice.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        _customMethods.Initialise()

      Catch exception As ScreenDataException
        ' ScreenDataException carries its own user message and parameter text; any other exception
        ' passes only the exception itself.
        Me.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing)
      Catch e As Exception
        Me.SetAbortAndClose(e, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' Placed in Finally so that an abort from either Catch is reported.
        If Me.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Applies permissions to each input, its label, and the Save and Delete buttons; the Cancel
    ''' button is left out.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .ContributionAmtTextBox.ControlPermissions.ApplyPermissionType()
        .ContributionAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IRATypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .IRATypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .PriorYearContributionAmtTextBox.ControlPermissions.ApplyPermissionType()
        .PriorYearContributionAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Events are suppressed while the caches are cleared so that no handler reacts to the
      ' emptied data.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.IRATypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False
      ' IsInitialised is still False here, so Refresh reloads every control and runs
      ' PostInitialise.
      Me.Refresh()
      ' Pressing Enter on the form triggers the Save button.
      CType(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
      _dataBinder.SetControlInitialValues()

      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try

        ' Reloads on first show, after unsaved edits, or when the cached data is no longer valid.
        ' An initialised, clean screen with valid SCREENDATA keeps its controls as they are.
        If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If
        Me.IsContentShowing = True

        If Not Me.IsInitialised Then
          ' A validation message from PostInitialise is shown and the screen closes. Any other
          ' message becomes a ScreenDataException, which the Catch below turns into an abort.
          Me.CustomMethodResult = _customMethods.PostInitialise()
          If Me.CustomMethodResult.HasMessage Then
            If Me.CustomMethodResult.IsValidation Then
              MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
              Me.ValidateAndClose()
              Return
            Else
              Throw New ScreenDataException(Me.CustomMethodResult)
            End If
          End If
        End If

        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

        _businessLogic.RefreshState()

        Me.SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch exception As ScreenDataException
        Me.SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing)
      Catch e As Exception
        Me.SetAbortAndClose(e, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' An abort flagged as a validation is not raised as a critical error.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' A preset InitialControl takes focus; otherwise the first tab stop on the form is selected.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl Is Nothing Then
        Me.SelectFirstControl()
      Else
        Me.InitialControl.Focus()
        Me.InitialControl.[Select]()
      End If
    End Sub

#Region "Control Helper Functions (from base form)"

    ''' <summary>
    ''' Skips controls whose TabStop is False by recursing, and counts each step in currentIndex.
    ''' With the defaults, the first call raises currentIndex to 1, and the 51st nested call exceeds
    ''' the limit of 50 and returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If
      Dim ctl As Control = Me.Screen.GetNextControl(currentControl, isForward)
      If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
        Return Me.GetNextControl(ctl, True, currentIndex, limit)
      Else
        Return ctl
      End If

    End Function


    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Searching from the form itself, forward and wrapping over nested tab stops, selects the
      ' first tab stop. A NonMaskedTextBox then has its text selection reset.
      Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
      If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

#End Region

  End Class
End Namespace
