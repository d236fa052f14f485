' Sets up the dialog used to edit a client service fee record, sizing and titling it and refusing
' entry to users denied the "Client Service Fees" security group. Initialise builds the Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View helpers, each given this object so
' they can reach one another through its properties. ShowScreen clears SCREENDATA cache items,
' calls Refresh, sets the accept button and initial values, then marks the screen initialised.
' Refresh rebinds controls only when needed, then reapplies permissions and state and focuses a
' control. Errors in either path go through SetAbortAndClose and MainForm.ScreenCriticalError.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Structures.GridControls
Imports System.Windows.Forms
Imports TELRAREL.Main
Imports TELRAREL.Main.Screens.ClientPrice
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces.Screens
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.ExceptionHandler

Namespace ClientPrice.Editor

   Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

   ''' <summary>
   ''' Helper objects are created once; the Nothing checks in Initialise keep the same instances
   ''' when Initialise runs again.
   ''' </summary>
   Private _view As View
   Private _dataBinder As DataBinder
   Private _businessLogic As BusinessLogic
   Private _controller As Controller
   Private _customMethods As CustomMethods
   Public Property SpawnParameters As SpawnParameters
   Friend Property CustomMethodResult As ICustomMethodResult
   Friend Property IsCloseOnSave As Boolean = True
   Friend Property IsResetOnSave As Boolean = False

   ''' <summary>
   ''' Typed as Object, so calls made through Screen, such as ActiveControl and GetNextControl, are
   ''' bound late at run time against the dialog form.
   ''' </summary>
   Friend Overloads ReadOnly Property Screen As Object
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

   Friend Overloads ReadOnly Property Fields As Fields
      Get
         Return _fields
      End Get
   End Property

   ''' <summary>
   ''' Works by the focused control's Name, so it depends on the cancel button being named
   ''' "CancelButton".
   ''' </summary>
   Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
         Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
   End Property

   Friend ReadOnly Property CustomMethods As CustomMethods
      Get
         Return _customMethods
      End Get
   End Property

   Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' Flags are reset first so that an abort from an earlier run does not carry over into this
      ' one.
      Me.SpawnParameters = spawnParameters
      IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 520
      DialogHeight = 516
      ScreenName = "ClientPrice.Editor"
      ScreenTitle = "Client Service Fee"

      'Check the Access Security Group for the current user
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Service Fees", False) = PermissionType.AccessDenied Then

         ' Passes the log text, the user message and the method name; Exit Sub then skips creating
         ' any of the helpers.
         AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Service Fees"), "You do not have permission to access to this screen", "Initialise")
         Exit Sub

      End If

      ' A ScreenDataException is caught first so its parameter text and user message reach
      ' SetAbortAndClose; any other exception passes Nothing for those.
      Try

         'This part is loading the Manage screen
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

         ' Controller is built after Fields and BusinessLogic because its constructor attaches
         ' BusinessLogic handlers to Fields controls through this object's properties.
         If _controller Is Nothing Then

            _controller = New Controller(Me)

         End If

         If _view Is Nothing Then

            _view = New View(Me)

         End If

         'To Initialise the CheckBox Control on the Access Criteria
         _customMethods.Initialise()

      Catch e As ScreenDataException

         SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing)

      Catch ex As Exception

         SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

         ' Runs whether or not an exception occurred, so any abort recorded during the Try is
         ' reported.
         If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
         End If

      End Try

   End Sub

   ''' <summary>
   ''' Applies permissions to each editable field, its label, and the save and delete buttons; the
   ''' cancel button is not included.
   ''' </summary>
   Public Overrides Sub ApplyInitialPermissions()

      With Fields

         .ClientFullPriceTextTextBox.ControlPermissions.ApplyPermissionType()
         .ClientFullPriceTextTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ClientIDSelector.ControlPermissions.ApplyPermissionType()
         .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
         .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
         .ClientPriceTextBox.ControlPermissions.ApplyPermissionType()
         .ClientPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ClientPricePercentTextBox.ControlPermissions.ApplyPermissionType()
         .ClientPricePercentTextBox_Label.ControlPermissions.ApplyPermissionType()
         .FormQtyTextBox.ControlPermissions.ApplyPermissionType()
         .FormQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
         .PrevYearClientFullPriceTextTextBox.ControlPermissions.ApplyPermissionType()
         .PrevYearClientFullPriceTextTextBox_Label.ControlPermissions.ApplyPermissionType()
         .PrevYearClientPriceTextTextBox.ControlPermissions.ApplyPermissionType()
         .PrevYearClientPriceTextTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ProjectComplexityIDComboBox.ControlPermissions.ApplyPermissionType()
         .ProjectComplexityIDComboBox_Label.ControlPermissions.ApplyPermissionType()
         .ProjectTypeIDComboBox.ControlPermissions.ApplyPermissionType()
         .ProjectTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
         .StandardFullPriceTextTextBox.ControlPermissions.ApplyPermissionType()
         .StandardFullPriceTextTextBox_Label.ControlPermissions.ApplyPermissionType()
         .StandardPriceTextBox.ControlPermissions.ApplyPermissionType()
         .StandardPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
         .TaxYearFromComboBox.ControlPermissions.ApplyPermissionType()
         .TaxYearFromComboBox_Label.ControlPermissions.ApplyPermissionType()
         .TaxYearToComboBox.ControlPermissions.ApplyPermissionType()
         .TaxYearToComboBox_Label.ControlPermissions.ApplyPermissionType()
         .EngagementLetterIDComboBox.ControlPermissions.ApplyPermissionType()
         .EngagementLetterIDComboBox_Label.ControlPermissions.ApplyPermissionType()
         .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
         .CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()

         .MainSaveButton.ControlPermissions.ApplyPermissionType()
         .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

   End Sub

   Public Overrides Sub ShowScreen()

      ' Cache items are cleared while IsSuppressEvents is on, and it is turned off again before
      ' Refresh runs.
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ProjectTypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.TaxYearFromComboBox_CACHEITEM = Nothing
      SCREENDATA.TaxYearToComboBox_CACHEITEM = Nothing
      SCREENDATA.EngagementLetterIDComboBox_CACHEITEM = Nothing

      WFSV.IsSuppressEvents = False

      Refresh()

      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DataBinder.SetControlInitialValues()

      ' Set last so the Refresh call above still sees IsInitialised as False; on the first showing
      ' that makes Refresh rebind every control.
      IsInitialised = True

   End Sub

   Public Overrides Sub Refresh()

      Try

         ' Rebinding is skipped only when the screen is initialised, the binder is not dirty and
         ' SCREENDATA is valid.
         If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

         IsContentShowing = True

         _businessLogic.Main_RefreshControlPermissions(UserInteractionType.SingleRecord, Nothing)
         _businessLogic.RefreshState()

         SelectInitialControl()

         If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch e As ScreenDataException

         SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing)

      Catch ex As Exception

         SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

         ' Unlike Initialise, the critical error is raised only when IsNotValidation is also true.
         If IsAbortAndClose AndAlso IsNotValidation Then
            MainForm.ScreenCriticalError(Me)
         End If

      End Try

   End Sub

   Public Overrides Function GetScreenView() As LayoutPanel

      Return _view.CreateScreen()

   End Function

   Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

      _businessLogic.KeyDown(key)

   End Sub

   Public Overrides Sub SelectInitialControl()

      ' Focuses and selects the preset initial control; without one, the first tab-stop control
      ' gets focus.
      If Not InitialControl Is Nothing Then

         InitialControl.Focus()
         InitialControl.Select()

      Else

         SelectFirstControl()

      End If

   End Sub

   ''' <summary>
   ''' Recursive search for the next control that has TabStop set. currentIndex counts calls, so
   ''' with the default limit of 50, calls 1 to 50 query the form and call 51 returns Nothing,
   ''' bounding the search on a form with no tab stops.
   ''' </summary>
   Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If Not ctl Is Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, True, currentIndex:=currentIndex, limit:=limit)

      Return ctl

   End Function

   Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

      ' wrap:=True makes moving past the last tab stop return to the first one.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

   End Sub

   Friend Sub SelectFirstControl()

      ' Starting from the form itself selects its first tab-stop control, searching nested
      ' containers.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' A NonMaskedTextBox that receives focus this way has its selection reset.
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then

         CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

      End If

   End Sub

   End Class

End Namespace
