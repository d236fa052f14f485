' Sets up and runs a dialog editor screen for a non-US bank interest record, acting as the hub
' that the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View parts receive in
' their constructors and reach back through. Initialise checks the "TDO Submissions" permission
' and then builds those parts. ShowScreen clears cached lookup items and calls Refresh, and only
' then marks the screen initialised, so the first Refresh binds the controls and runs the
' post-initialise custom step. Failures in either path end in abort-and-close plus a
' critical-error report to the main form.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxInterest_NonUS.Editor
    Public Class [Configuration]
      Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private Members"
      ''' <summary>
      ''' Each part below is created in Initialise only while still Nothing, and is handed this
      ''' Configuration so it can reach the others.
      ''' </summary>
      Private _view As View
      Private _dataBinder As DataBinder
      Private _businessLogic As BusinessLogic
      Private _controller As Controller
      Private _customMethods As CustomMethods

      Private _SpawnParameters As SpawnParameters
      ''' <summary>
      ''' Holds the outcome of the latest PostInitialise call, which Refresh reads to choose between
      ''' showing a message and closing, or raising an exception.
      ''' </summary>
      Private _CustomMethodResult As Common.Structures.ICustomMethodResult

      Private _IsCloseOnSave As Boolean
      Private _IsResetOnSave As Boolean
#End Region

#Region "Public Properties"

      ''' <summary>
      ''' Close-on-save starts on and reset-on-save starts off; the code that reads these flags
      ''' decides what they do.
      ''' </summary>
      Public Sub New()
        ' Set Defaults
        IsCloseOnSave = True
        IsResetOnSave = False
      End Sub

      Public Property SpawnParameters As SpawnParameters
        Get
          Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
          _SpawnParameters = value
        End Set
      End Property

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

#End Region

#Region "Getters for Friend Things"
      ''' <summary>
      ''' Typed as Object, so calls made through it, such as ActiveControl and SelectNextControl,
      ''' are bound at run time against whatever DialogForm holds.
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
          ' Downcasts the base class's _fields, which holds this screen's Fields type once
          ' Initialise has created it and is Nothing before that.
          Return DirectCast(_fields, Fields)
        End Get
      End Property

      Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
          ' True only while the focused control is named "CancelButton"; a control with any other
          ' name gives False.
          Return Screen.ActiveControl.Name = "CancelButton"
        End Get
      End Property
#End Region

      Friend ReadOnly Property CustomMethods As CustomMethods
        Get
          Return _customMethods
        End Get
      End Property

#Region "Public Methods"
      Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

        ' Clearing the initialised and abort flags first means a repeated Initialise starts from
        ' the same state as the first one.
        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 420
        DialogHeight = 429
    
        ScreenName = "TaxInterest_NonUS.Editor"
        ScreenTitle = "Non-US Bank Interest"

        ' Check Permission
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
          ' Access Denied
          AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
          ' Leaving here skips building every part, so there are no Fields, binder or logic for
          ' the screen to use.
          Exit Sub
        End If

        Try
          ' Because of the Is Nothing checks, a repeated Initialise reuses the existing parts, and
          ' the Controller's event handlers are attached only once.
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
          ' The Controller must be built after Fields and BusinessLogic, because its constructor
          ' attaches handlers from one to the other; built earlier, those references would still
          ' be Nothing.
          If _controller Is Nothing Then
            _controller = New Controller(Me)
          End If

          If _view Is Nothing Then
            _view = New View(Me)
          End If

          ' Runs only after every part exists, so the custom step can reach any of them through
          ' this Configuration.
          _customMethods.Initialise()

        Catch e As ScreenDataException
          SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

        Catch e As Exception
          SetAbortAndClose(e)

        Finally
          ' Both catch branches set the abort flag, so any failure while building is reported to
          ' the main form as a critical error.
          If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
          End If
        End Try

      End Sub

      ' Set up initial control visibility
      Public Overrides Sub ApplyInitialPermissions()
        With Fields
          .BankAccountNoTextBox.ControlPermissions.ApplyPermissionType()
          .BankAccountNoTextBox_Label.ControlPermissions.ApplyPermissionType()
          .BankNameTextBox.ControlPermissions.ApplyPermissionType()
          .BankNameTextBox_Label.ControlPermissions.ApplyPermissionType()
          .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
          .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
          .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
          .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
          .InterestAmtTextBox.ControlPermissions.ApplyPermissionType()
          .InterestAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
          .PriorYearInterestAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
          .PriorYearInterestAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
          .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
          .TaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
          .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
      End Sub
    
        Public Overrides Sub ShowScreen()

        ' Events are suppressed while the cached combo box items are cleared, so change handlers
        ' do not run against half-reset data.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, which forces a control refresh and runs
      ' PostInitialise; setting the flag before this call would skip both.
      Refresh()
      ' Pressing Enter in the dialog then triggers the save button.
      DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
      IsInitialised = True

    End Sub

      Public Overrides Sub Refresh()
        Try

          ' Controls are rebound on the first refresh, when the binder has pending changes, or
          ' when the screen data fails its validity check; otherwise the current control values
          ' stay.
          If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
          End If

          IsContentShowing = True

          If Not IsInitialised Then
            CustomMethodResult = _customMethods.PostInitialise()
            ' A validation message is shown to the user and the screen closes through
            ' ValidateAndClose. Any other message becomes a ScreenDataException, which the catch
            ' below turns into abort-and-close.
            If CustomMethodResult.HasMessage Then
              If CustomMethodResult.IsValidation Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                ValidateAndClose()
                Exit Sub
              Else
                Throw New ScreenDataException(CustomMethodResult)
              End If
            End If
          End If

        ' Permissions and state are reapplied on every refresh, after any rebinding, so they
        ' reflect the values just loaded.
        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

        _businessLogic.RefreshState()
        SelectInitialControl()
    
        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        Catch e As ScreenDataException
          SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

        Catch e As Exception
          SetAbortAndClose(e)

        Finally
          ' A close caused by validation is not reported; only aborts for which IsNotValidation
          ' holds reach the main form as critical errors.
          If IsAbortAndClose AndAlso IsNotValidation Then
            MainForm.ScreenCriticalError(Me)
          End If
        End Try
      End Sub

#End Region

#Region "Implemented Methods From Screen"
      Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
      End Function

      ' implementing method used to trap keydown events on the form.
      Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
      End Sub
#End Region

#Region "GotFocus/LostFocus"
    
      ''' <summary>
      ''' Focus goes to InitialControl when one is set; otherwise it goes to the first tab stop on
      ''' the form.
      ''' </summary>
      Public Overrides Sub SelectInitialControl()
    
        If InitialControl IsNot Nothing Then
          InitialControl.Focus()
          InitialControl.Select()
          Exit Sub
        End If
        SelectFirstControl()
      End Sub
    
      ''' <summary>
      ''' Walks the form's tab order from currentControl and skips controls whose TabStop is off by
      ''' calling itself again. currentIndex counts the steps: with the default limit of 50, the
      ''' 51st call returns Nothing, so a run of controls without tab stops cannot recurse without
      ''' end.
      ''' </summary>
      Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
          currentIndex = currentIndex + 1
        If currentIndex > limit Then
          Return Nothing
        End If
        Dim ctl As Control = Screen.GetNextControl(ctl:= currentControl, forward:= isForward)
        If ctl IsNot Nothing AndAlso (Not ctl.TabStop) Then
          Return GetNextControl(ctl, True, currentIndex, limit)
        Else
          Return ctl
        End If
      End Function
    
      Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Unlike GetNextControl, this moves focus itself, considers only tab stops, searches
        ' nested containers and wraps past the last control.
        Screen.SelectNextControl(ctl:= currentControl, forward:= isForward, tabStopOnly:= True, nested:= True, wrap:= True)
      End Sub

      Friend Sub SelectFirstControl()
        ' Starting from the form itself with wrap on selects the first tab stop in tab order; if
        ' that control is a non-masked text box, its selection is then reset.
        Screen.SelectNextControl(ctl:= Screen, forward:= True, tabStopOnly:= True, nested:= True, wrap:= True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
          DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
      End Sub
#End Region

    End Class


End Namespace
