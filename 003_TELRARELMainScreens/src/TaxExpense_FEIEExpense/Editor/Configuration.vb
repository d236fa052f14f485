' Builds and runs the FEIE expense editor dialog: Initialise checks the user's "TDO Submissions"
' permission, then creates the fields, data binder, business logic, controller and view that all
' share this configuration. Controller's constructor reads Fields and BusinessLogic, so both must
' exist before it is created. ShowScreen clears the cached data and calls Refresh while
' IsInitialised is still False, so DataBinder reloads and resets every control before
' BusinessLogic applies permissions and state. Failures during setup or refresh are recorded with
' SetAbortAndClose and reported through MainForm.ScreenCriticalError.
Imports TELRAREL.Common

Namespace TaxExpense_FEIEExpense.Editor

''' <summary>
''' Holds four flags that are fixed at construction; the properties are read-only, so a changed
''' state needs a new instance.
''' </summary>
Public Structure State

   Public ReadOnly Property Add As Boolean
   Public ReadOnly Property Edit As Boolean
   Public ReadOnly Property ExpenseTypeID_IsNotOther As Boolean
   Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

   Public Sub New(ByVal [Add] As Boolean, ByVal [Edit] As Boolean, ByVal [ExpenseTypeID_IsNotOther] As Boolean, ByVal [TaxReturnStatusID_IsFinal] As Boolean)
      Me.Add = [Add]
      Me.Edit = [Edit]
      Me.ExpenseTypeID_IsNotOther = [ExpenseTypeID_IsNotOther]
      Me.TaxReturnStatusID_IsFinal = [TaxReturnStatusID_IsFinal]
   End Sub
End Structure

Public Class Configuration
   Inherits RalnoRo.WinForms.Base.Configuration

   Private _view As View
   Private _dataBinder As DataBinder
   Private _businessLogic As BusinessLogic
   Private _controller As Controller

   Public Property SpawnParameters As SpawnParameters

   Friend Property IsCloseOnSave As Boolean = True
   Friend Property IsResetOnSave As Boolean = False

   Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      ' Cleared first so the next DataBinder.RefreshControls takes the first-display path, resets
      ' the fields and reads TaxExpenseID from the spawn parameters.
      MyBase.IsInitialised = False

      MyBase.ClearAbortAndClose()

      MyBase.DialogWidth = 620
      MyBase.DialogHeight = 313

      MyBase.ScreenName = "TaxExpense_FEIEExpense.Editor"
      MyBase.ScreenTitle = "FEIE Expense"

      ' When access is denied nothing below is created, so Fields, DataBinder and BusinessLogic
      ' stay Nothing for this configuration.
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
         MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")

      Else

         Try

            ' The Is Nothing guards let Initialise run again without replacing the components, so
            ' Controller does not attach its handlers a second time.
            If _fields Is Nothing Then _fields = New Fields(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

         Catch ex As Structures.ScreenDataException

            ' ScreenDataException carries the parameter text and a user-facing message; any other
            ' exception passes only the exception itself.
            MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

         Catch ex As Exception

            MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

         Finally

            ' Runs after either catch, so an abort raised during construction is reported as a
            ' critical screen error.
            If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

         End Try

      End If
   End Sub

   Public Overrides Sub ApplyInitialPermissions()
      With Fields
         .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
         .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
         .ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
         .ExpenseAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
         .OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
         .OtherExpenseTextTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()
         .ExpenseTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
         .MainSaveButton.ControlPermissions.ApplyPermissionType()
         .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
   End Sub

   Public Overrides Sub ShowScreen()
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

      ' Clearing the cached record and both lookup lists means the following Refresh fetches them
      ' again instead of showing data from an earlier display.
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = Nothing

      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' IsInitialised is still False here, so Refresh always reloads the controls; it becomes True
      ' only once the screen is fully shown.
      Me.Refresh()

      ' Makes Enter act as a click on the Save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DataBinder.SetControlInitialValues()

      MyBase.IsInitialised = True
   End Sub

   Public Overrides Sub Refresh()
      Try
         ' Reloads on first display, after unsaved edits, or when the cached data is invalid; for
         ' example, a clean, valid and initialised screen skips the reload but still reapplies
         ' permissions and state below.
         If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
            _dataBinder.RefreshControls()
         End If

         MyBase.IsContentShowing = True

         _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initialising, Nothing)

         _businessLogic.RefreshState()

         Me.SelectInitialControl()

         If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As Structures.ScreenDataException

         MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

         MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

         ' An abort that comes from a validation result is not reported as a critical error.
         If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then MainForm.ScreenCriticalError(Me)

      End Try
   End Sub

   Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
   End Function

   Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
   End Sub

   Public Overrides Sub SelectInitialControl()
      If MyBase.InitialControl IsNot Nothing Then
         MyBase.InitialControl.Focus()
         MyBase.InitialControl.Select()

      Else
         SelectFirstControl()

      End If
   End Sub

   ''' <summary>
   ''' Walks the tab order recursively, skipping controls whose TabStop is False; currentIndex
   ''' counts the steps, so with the default limit of 50 the search gives up and returns Nothing
   ''' after 50 calls.
   ''' </summary>
   Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      Dim ctl As Control = Me.Screen.GetNextControl(currentControl, isForward)
      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
         Return GetNextControl(ctl, True, currentIndex, limit)
      Else
         Return ctl
      End If
   End Function

   Friend Sub SelectNextControl(ByVal currentControl As Control, Optional ByVal isForward As Boolean = True)
      Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
   End Sub

   ''' <summary>
   ''' Starting from the form itself selects the first control that can take focus; a
   ''' NonMaskedTextBox then has its selection reset.
   ''' </summary>
   Friend Sub SelectFirstControl()
      Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
      If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
         DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
   End Sub

   Friend ReadOnly Property Screen
      Get
         Return MyBase.DialogForm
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
         ' True only when the focused control is named "CancelButton".
         Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
   End Property
End Class
End Namespace
