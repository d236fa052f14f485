' Configures and hosts the tax dependent expense editor screen. Initialise checks the user's TDO
' Submissions permission, then builds the fields, data binder, business logic, controller and
' view. Each of these receives this object and reaches the others through its properties.
' ShowScreen clears the cached screen data, runs Refresh, makes the save button the dialog's
' accept button and only then marks the screen initialised. An exception during setup or refresh
' becomes an abort-and-close that MainForm reports.
Imports System.ComponentModel.Design
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxDependentExpense.Editor
Namespace TaxDependentExpense.Editor
Public Class Configuration
   Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"
   Private _view As View
   Private _dataBinder As DataBinder
   Private _businessLogic As BusinessLogic
   Private _controller As Controller

   Private _SpawnParameters As SpawnParameters
#End Region

#Region "Properties"
   Public Property SpawnParameters As SpawnParameters
      Get
         Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
         _SpawnParameters = value
      End Set
   End Property

   'some tax dependent expense specific properties
   Friend Property IsCloseOnSave As Boolean = True
   Friend Property IsResetOnSave As Boolean = False

   ''' <summary>
   ''' Returns the dialog form typed as Object, so member calls made through Screen below are bound
   ''' late at run time.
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
   ''' The check compares the focused control's Name with "CancelButton", so it depends on that name
   ''' rather than on which Fields member holds the button.
   ''' </summary>
   Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
         Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
   End Property
#End Region

#Region "Initialise"
   Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      ' Cleared here and set back to True only at the end of ShowScreen, which makes the first
      ' Refresh reload every control.
      IsInitialised = False

      ClearAbortAndClose()
      DialogWidth = 520
      DialogHeight = 313
      ScreenName = "TaxDependentExpense.Editor"
      ScreenTitle = "Child Care Expense"

      ' A denied permission stops setup before any collaborator is built, so no handlers get
      ' attached.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = Security.PermissionType.AccessDenied Then
         AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
         Exit Sub
      End If

      Try

         ' Order matters: Controller reads Fields and BusinessLogic to attach its handlers, so
         ' both must exist before it is created. The Is Nothing checks keep existing instances if
         ' Initialise runs again.
         If _fields Is Nothing Then _fields = New Fields(Me)
         If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
         If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
         If _controller Is Nothing Then _controller = New Controller(Me)
         If _view Is Nothing Then _view = New View(Me)
      Catch ex As ScreenDataException
         SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         SetAbortAndClose(ex)
      Finally
         ' Runs whether setup succeeded or not, and reports to MainForm only when abort-and-close
         ' was flagged.
         If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

   End Sub
#End Region

#Region "ApplyInitialPermissions"
   Public Overrides Sub ApplyInitialPermissions()
      Dim f = Fields
      f.ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
      f.ExpenseAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
      f.TaxDependentIDComboBox.ControlPermissions.ApplyPermissionType()
      f.TaxDependentIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      f.TaxDependentProviderIDComboBox.ControlPermissions.ApplyPermissionType()
      f.TaxDependentProviderIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      f.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
      f.CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      f.MainSaveButton.ControlPermissions.ApplyPermissionType()
      f.MainDeleteButton.ControlPermissions.ApplyPermissionType()
   End Sub
#End Region

#Region "ShowScreen"
   Public Overrides Sub ShowScreen()
      ' Events are suppressed while the cached items are cleared, so the combo box change handlers
      ' do not react to this reset.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.TaxDependentIDComboBox_CACHEITEM = Nothing
      SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM = Nothing
      SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      Refresh()
      ' Pressing Enter in the dialog then triggers the save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DataBinder.SetControlInitialValues()
      ' Set last so the Refresh above still treats the screen as not yet initialised.
      IsInitialised = True
   End Sub
#End Region

#Region "Refresh"
   Public Overrides Sub Refresh()
      Try
         ' Controls are reloaded on the first display, when the binder holds unsaved changes, or
         ' when the screen data is invalid; otherwise the current values stay.
         If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
            _dataBinder.RefreshControls()

         End If
         IsContentShowing = True

         _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Other)

         Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

         _businessLogic.RefreshState()

         SelectInitialControl()

         If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As ScreenDataException
         SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         SetAbortAndClose(ex)
      Finally
         ' Unlike Initialise, a critical error is reported here only when IsNotValidation also
         ' holds.
         If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try
   End Sub
#End Region

#Region "GetScreenView"
   Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
   End Function
#End Region

#Region "KeyDown"
   Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
   End Sub
#End Region

   'below are methods related to the initial screen focus:
#Region "SelectInitialControl"
   Public Overrides Sub SelectInitialControl()

      If Not InitialControl Is Nothing Then
         InitialControl.Focus()
         InitialControl.Select()
      Else
         SelectFirstControl()
      End If
   End Sub
#End Region

#Region "SelectNextControl"
   ''' <summary>
   ''' Walks the dialog's tab order from currentControl and skips controls with TabStop off. Each
   ''' skip recurses with isForward True, so only the first step follows the given direction. The
   ''' counter caps the walk: with the default limit of 50, the 51st call returns Nothing, so a run
   ''' of non-tab-stop controls cannot recurse without end.
   ''' </summary>
   Friend Function GetNextControl(currentControl As Control, [isForward] As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex = currentIndex + 1
      If currentIndex > limit Then Return Nothing

      Dim firstNextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=[isForward])
      If Not firstNextControl Is Nothing AndAlso
      Not firstNextControl.TabStop Then
         Return GetNextControl(firstNextControl, True, currentIndex, limit)
      End If
      Return firstNextControl
   End Function

   Friend Sub SelectNextControl(currentControl As Control, [isForward] As Boolean)

      Screen.SelectNextControl(ctl:=currentControl, forward:=[isForward], tabStopOnly:=True, nested:=True, wrap:=True)
   End Sub

   Friend Sub SelectFirstControl()
      ' Starting from the dialog itself selects its first tab stop, including controls nested in
      ' containers, and wraps if needed.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

   End Sub
#End Region

End Class
End Namespace
