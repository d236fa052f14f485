' Sets up and runs the "Child Care Provider" editor dialog for tax dependent providers. Initialise
' checks the "TDO Submissions" permission, then builds the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View helpers. Each helper is handed this configuration and shares
' it as common state. ShowScreen must follow Initialise: it clears cached items, calls Refresh
' while IsInitialised is still False, then binds initial values and sets the flag. Refresh rebinds
' controls when needed, runs the PostInitialise custom method only on that first pass, and updates
' permissions, subtitle and state through BusinessLogic.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.CustomMethods
Imports TELRAREL.Common.Configuration
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Misc
Imports TELRAREL.Common.Models
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace TaxDependentProvider.Editor
Public Class Configuration
   Inherits RalnoRo.WinForms.Base.Configuration

   Private _view As View
   Private _dataBinder As DataBinder
   Private _businessLogic As BusinessLogic
   Private _controller As Controller
   Private _customMethods As CustomMethods

   Property SpawnParameters As SpawnParameters
   Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

   Friend Property IsCloseOnSave As Boolean = True
   Friend Property IsResetOnSave As Boolean = False

   Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      ' IsInitialised is reset so that the next ShowScreen and Refresh treat the screen as new and
      ' run PostInitialise again.
      IsInitialised = False
      ClearAbortAndClose()
      DialogWidth = 520
      DialogHeight = 429
      ScreenName = "TaxDependentProvider.Editor"
      ScreenTitle = "Child Care Provider"
      ' This check runs before the Try, so on Access Denied no helpers are built and the Finally
      ' block's critical-error report is not reached.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
         AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
         Exit Sub
      End If
      Try
         ' Each helper is created only when it is absent, so a repeated Initialise reuses the
         ' existing instances. Controller must come after Fields and BusinessLogic, because its
         ' constructor attaches handlers from one to the other.
         _fields = If(_fields, New Fields(Me))
         _customMethods = If(_customMethods, New CustomMethods(Me))
         _dataBinder = If(_dataBinder, New DataBinder(Me))
         _businessLogic = If(_businessLogic, New BusinessLogic(Me))
         _controller = If(_controller, New Controller(Me))
         _view = If(_view, New View(Me))
         _customMethods.Initialise()
      Catch dbErr As TELRAREL.Common.Structures.ScreenDataException
         ' A ScreenDataException supplies its own message, parameter text and user message, while
         ' any other exception passes only the exception itself; both record the method name.
         SetAbortAndClose(dbErr, dbErr.Message, dbErr.ParameterText, dbErr.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependentProvider\TaxDependentProvider.Editor\Configuration.vb", "Initialise")
      Catch ex As Exception
         SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependentProvider\TaxDependentProvider.Editor\Configuration.vb", "Initialise")
      Finally
         ' Any failure in the constructors or in CustomMethods.Initialise sets the abort flag and
         ' is reported here as a critical screen error.
         If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Applies the permission type of each provider field, its label, and the edit-address, save and
   ''' delete buttons; the cancel button is not in this list.
   ''' </summary>
   Public Overrides Sub ApplyInitialPermissions()
      With Fields
         .ProviderNameTextBox.ControlPermissions.ApplyPermissionType()
         .ProviderNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ProviderRefTextBox.ControlPermissions.ApplyPermissionType()
         .ProviderRefTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ProviderTypeIDComboBox.ControlPermissions.ApplyPermissionType()
         .ProviderTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
         .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
         .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
         .ProviderFullAddressTextBox.ControlPermissions.ApplyPermissionType()
         .ProviderFullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
         .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
         .MainSaveButton.ControlPermissions.ApplyPermissionType()
         .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
   End Sub

   Public Overrides Sub ShowScreen()

      WFSV.IsSuppressEvents = True       'prevent ScreenData OnPropertyChanged events

      SCREENDATA.CacheItem = Nothing

      SCREENDATA.ProviderTypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing

      ' Events must be on again before Refresh runs, so that later edits raise property changes.
      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False here, so controls are always rebound and PostInitialise runs
      ' on this pass.
      Refresh()


      ' Pressing Enter in the dialog clicks the save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      ' Initial values are set after Refresh, so they are not overwritten by the first rebinding.
      _dataBinder.SetControlInitialValues()

      IsInitialised = True
   End Sub

   Public Overrides Sub Refresh()

      Try
         ' After initialisation, with clean and valid data, rebinding is skipped and only
         ' permissions, subtitle and state below are refreshed.
         If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
            _dataBinder.RefreshControls()
         End If

         IsContentShowing = True

         If Not IsInitialised Then

            CustomMethodResult = _customMethods.PostInitialise

            ' A validation result shows its message and closes the screen; any other message is
            ' raised as a ScreenDataException and aborts the screen.
            If CustomMethodResult.HasMessage Then
               If CustomMethodResult.IsValidation Then
                  MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                  ValidateAndClose()
                  Exit Sub
               Else
                  Throw New TELRAREL.Common.Structures.ScreenDataException(CustomMethodResult)
               End If
            End If

         End If

         _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
         Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

         _businessLogic.RefreshState()

         SelectInitialControl()

         If RENNONOR.IsRefreshMenuCount Then
            MainForm.RefreshMenuItems()
         End If

      Catch dbErr As TELRAREL.Common.Structures.ScreenDataException
         SetAbortAndClose(dbErr, dbErr.Message, dbErr.ParameterText, dbErr.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependentProvider\TaxDependentProvider.Editor\Configuration.vb", "Refresh")
      Catch ex As Exception
         SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependentProvider\TaxDependentProvider.Editor\Configuration.vb", "Refresh")
      Finally
         ' Validation closes are excluded, so the ValidateAndClose path above does not also report
         ' a critical error.
         If IsAbortAndClose AndAlso IsNotValidation Then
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

   Public Overrides Sub SelectInitialControl()
      ' Focuses InitialControl when one has been set; otherwise the first tab-stop control is
      ' selected.
      If InitialControl IsNot Nothing Then
         InitialControl.Focus()
         InitialControl.Select()
      Else
         SelectFirstControl()
      End If
   End Sub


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

   Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
         ' True when the dialog's focused control is named "CancelButton".
         Return Screen.ActiveControl.Name = "CancelButton"
      End Get
   End Property

   Friend ReadOnly Property CustomMethods As CustomMethods
      Get
         Return _customMethods
      End Get
   End Property

   ''' <summary>
   ''' Walks the dialog's tab order from currentControl, skipping controls whose TabStop is False,
   ''' and returns Nothing when the form has no next control. With the default limit of 50, the
   ''' first call counts step 1; a 51st step returns Nothing, which bounds the recursion.
   ''' </summary>
   Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
         Return Nothing
      End If

      Dim newControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If newControl IsNot Nothing AndAlso Not newControl.TabStop Then
         Return GetNextControl(newControl, isForward, currentIndex, limit)
      Else
         Return newControl
      End If
   End Function
   Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Wrap is on, so moving past the last tab stop returns to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
   End Sub

   Friend Sub SelectFirstControl()
      'Select the first control in the tab order
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' Only a NonMaskedTextBox gets ResetSelection after the first control is selected; other
      ' control types are left as selected.
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
         DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
   End Sub

End Class


End Namespace
