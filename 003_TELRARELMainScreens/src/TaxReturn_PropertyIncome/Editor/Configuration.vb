' Sets up and drives the Rental Property and Income editor screen: Initialise checks the user's
' permission and then builds the screen's collaborators once, each given this object so they can
' reach one another through its properties. ShowScreen clears cached screen and grid data, calls
' Refresh and records the screen as initialised, which changes what later Refresh calls reload.
' Refresh rebinds controls when needed, reloads the main grid, reapplies permissions and state,
' and sets focus. Any exception during Initialise or Refresh marks the screen to abort and close
' and reports it to the main form.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_PropertyIncome.Editor
''' <summary>
'''    Defines the configuration class for the TaxReturn_PropertyIncome.Editor
'''    SCREEN - Rental Property and Income
''' </summary>
Public Class Configuration
   Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

   Dim _view As View
   Dim _dataBinder As DataBinder
   Dim _businessLogic As BusinessLogic
   Dim _controller As Controller

   Dim _customMethods As CustomMethods

   Dim _SpawnParameters As SpawnParameters
   Dim _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

   ''' <summary>
   ''' Reset to False by every ShowScreen call.
   ''' </summary>
   Dim _IsCloseOnSave As Boolean = False
   Dim _IsResetOnSave As Boolean = False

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
   ''' Typed as Object, so members used on it, such as ActiveControl and GetNextControl, are
   ''' resolved at run time against the underlying dialog form.
   ''' </summary>
   Friend ReadOnly Property Screen() As Object
      Get
         Return MyBase.DialogForm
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

   Friend ReadOnly Property Fields() As Fields
      Get
         Return DirectCast(_fields, Fields)
      End Get
   End Property

   Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
         ' True only when the focused control is named "CancelButton".
         Return Screen.ActiveControl.Name = "CancelButton"
      End Get
   End Property

   Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
         Return _customMethods
      End Get
   End Property

#End Region
#Region "Initialise"

   Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

      ' Cleared before the permission check so the screen is not treated as initialised until
      ' ShowScreen completes.
      MyBase.IsInitialised = False
      MyBase.ClearAbortAndClose()

      MyBase.DialogWidth = 1520
      MyBase.DialogHeight = 525

      MyBase.ScreenName = "TaxReturn_PropertyIncome.Editor"
      MyBase.ScreenTitle = "Rental Property and Income"

      ' An Access Denied permission on the "TDO Submissions" group stops here, before any
      ' collaborator is created.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
         MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
                             "You do not have permission to access to this screen", "Initialise")
         Return
      End If

      Try

         ' Each collaborator is created only when missing, so calling Initialise again keeps the
         ' existing objects; CustomMethods.Initialise below runs only after all six exist.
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

         If _controller Is Nothing Then
            _controller = New Controller(Me)
         End If

         If _view Is Nothing Then
            _view = New View(Me)
         End If

         _customMethods.Initialise()

      Catch CSEx As TELRAREL.Common.Structures.ScreenDataException
         MyBase.SetAbortAndClose(CSEx, CSEx.Message, CSEx.ParameterText, CSEx.UserErrorMessage, MethodName:="Initialise")
      Catch ex As Exception
         MyBase.SetAbortAndClose(ex, MethodName:="Initialise")
      Finally
         ' Runs whether or not an exception was caught, so an abort already set before the Try is
         ' also reported.
         If MyBase.IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(Me)
         End If
      End Try

   End Sub

#End Region
#Region "Apply Initial Permissions"

   Public Overrides Sub ApplyInitialPermissions()

      With Me.Fields
         .PropertyIncomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
         .PropertyIncomeYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
         .Main_AddTaxPropertyButton.ControlPermissions.ApplyPermissionType()
         .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With

   End Sub

#End Region
#Region "Show / Refresh"

   Public Overrides Sub ShowScreen()

      ' Events are suppressed while cached data and the grid are cleared, and resumed before
      ' Refresh so the reload can raise them normally.
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      SCREENDATA.PropertyIncomeYNAnswerIDComboBox_CACHEITEM = Nothing

      Grid_DATA.CacheItem = Nothing
      Me.Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False

      Refresh()

      ' Makes Enter on the form press the main save button.
      CType(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

      Me.DataBinder.SetControlInitialValues()

      IsCloseOnSave = False
      ' Set last: until this point Refresh always rebinds controls; afterwards it rebinds only
      ' when the binder is dirty or the screen data is invalid.
      MyBase.IsInitialised = True

   End Sub

   Public Overrides Sub Refresh()

      Try

         ' For example, after the first show with unchanged, valid data, all three tests are false
         ' and controls are not rebound.
         If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
            _dataBinder.RefreshControls()
         End If

         MyBase.IsContentShowing = True

         If MyBase.IsContentShowing Then
            _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
         End If

         ' Stops before permissions, state and focus are applied if the grid reload flagged an
         ' abort.
         If MyBase.IsAbortAndClose Then
            Return
         End If

         _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)

         _businessLogic.RefreshState()

         SelectInitialControl()

         If RENNONOR.IsRefreshMenuCount Then
            My.Forms.MainForm.RefreshMenuItems()
         End If

      Catch CSEx As TELRAREL.Common.Structures.ScreenDataException
         MyBase.SetAbortAndClose(CSEx, CSEx.Message, CSEx.ParameterText, CSEx.UserErrorMessage, MethodName:="Refresh")
      Catch ex As Exception
         MyBase.SetAbortAndClose(ex, MethodName:="Refresh")
      Finally
         ' An abort is reported to the main form only when IsNotValidation is also true.
         If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
            My.Forms.MainForm.ScreenCriticalError(Me)
         End If
      End Try

   End Sub

   Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
   End Function

#End Region
#Region "Key Down Event"

   Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
   End Sub

#End Region
#Region "Selection"

   Public Overrides Sub SelectInitialControl()

      If Not MyBase.InitialControl Is Nothing Then
         MyBase.InitialControl.Focus()
         MyBase.InitialControl.Select()
      Else
         SelectFirstControl()
      End If

   End Sub

   ''' <summary>
   ''' Selects the next visible control in the Tab Order
   ''' </summary>
   ''' <param name="currentControl">Base Control to start from</param>
   ''' <param name="isForward">Direction to search</param>
   ''' <param name="currentIndex">current iteration</param>
   ''' <remarks>Try to make this run as fast as possible. Called quite a lot!</remarks>
   Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

      ' The count rises by one per call; with the default limit of 50, at most 50 calls reach
      ' Screen.GetNextControl, and the 51st returns Nothing.
      currentIndex += 1
      If currentIndex > limit Then

         Return Nothing

      Else

         Dim result As System.Windows.Forms.Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

         ' A control whose TabStop is False is skipped by searching again from it, always forward;
         ' a Nothing result ends the search.
         If Not result Is Nothing AndAlso result.TabStop = False Then
            Return GetNextControl(result, True, currentIndex, limit)
         Else
            Return result
         End If

      End If

   End Function

   ''' <summary>
   ''' Selects the next visible control in the Tab Order
   ''' </summary>
   ''' <remarks>Overrides the Screen.SelectNextControl
   ''' Try to make this run as fast as possible. Called quite a lot!</remarks>
   Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)

      ' Moves focus among tab-stop controls, including nested ones, wrapping from the last to the
      ' first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

   End Sub

   ''' <summary>
   ''' sets focus to the first visible/enabled control
   ''' </summary>
   ''' <remarks>Overrides the Screen.SelectFirstControl function
   ''' Try to make this run as fast as possible. Called quite a lot!</remarks>
   Friend Sub SelectFirstControl()

      ' Starting from the screen itself selects its first tab-stop control.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' A plain text box that gains focus has its selection reset.
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
         CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

   End Sub

#End Region

End Class

End Namespace
