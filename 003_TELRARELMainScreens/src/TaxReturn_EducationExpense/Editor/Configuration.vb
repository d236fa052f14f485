' Sets up and hosts the education-expense editor and implements the base screen lifecycle.
' Initialise checks group permission and then creates the fields, data binder, business logic,
' controller and view in that order. ShowScreen clears cached data, refreshes, sets the accept
' button and initial values, then marks the screen initialised. Refresh reloads controls when
' needed and reapplies permissions and state. Focus helpers serve BusinessLogic.KeyDown.
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxReturn_EducationExpense.Editor

Namespace TaxReturn_EducationExpense.Editor

  Public Class Configuration : Inherits Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' With these defaults a successful save closes the dialog with OK instead of reloading it.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Declared without a type, so it is Object and member calls made through it, such as
    ''' ActiveControl, are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen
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

    ''' <summary>
    ''' Hides the base Fields member, giving the typed Fields held in the base field _fields.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        'moved from business logic because const was added for cancel button.
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property


    ''' <summary>
    ''' Clears IsInitialised and any abort state before anything else, so the first Refresh after
    ''' this always reloads controls. Creation order matters: Controller binds to Fields and
    ''' BusinessLogic, so both must exist first. Each Nothing check makes a repeated call reuse
    ''' existing parts.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      IsInitialised = False

      ClearAbortAndClose()

      'Size
      DialogWidth = 620
      DialogHeight = 226

      'Names
      ScreenName = "TaxReturn_EducationExpense.Editor"
      ScreenTitle = "US Educational Expenses"

      ' A Hide permission on the group ends setup before any part is created.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.Hide Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")

        Exit Sub
      End If

      Try

        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch ScreenDataEx As ScreenDataException
        SetAbortAndClose(ScreenDataEx, ScreenDataEx.Message, ScreenDataEx.ParameterText, ScreenDataEx.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Me.Fields

        .EducationExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .EducationExpenseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Event suppression covers only the clearing of the two cached items and is lifted before
      ' Refresh runs.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.EducationExpenseYNAnswerIDComboBox_CACHEITEM = Nothing

      WFSV.IsSuppressEvents = False
      ' IsInitialised is still False here, so this Refresh always calls RefreshControls.
      Refresh()

      ' Pressing Enter in the dialog then triggers the Save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      ' Initial values are recorded after the first refresh, and only then is the screen marked
      ' initialised.
      DataBinder.SetControlInitialValues()

      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Controls reload on first show, when there are unsaved changes, or when the screen data
        ' is invalid; otherwise only permissions, state and focus are refreshed.
        If IsInitialised = False OrElse DataBinder.IsDirty = True OrElse SCREENDATA.IsValid = False Then
          ''this is the refresh override
          DataBinder.RefreshControls()
        End If

        IsContentShowing = True

        ' Modal rules must be set before RefreshState, because RefreshState applies the final
        ' permissions.
        BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.forceRefresh)

        BusinessLogic.RefreshState()
        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If
      Catch ScreenDataEx As ScreenDataException
        SetAbortAndClose(ScreenDataEx, ScreenDataEx.Message, ScreenDataEx.ParameterText, ScreenDataEx.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' A set abort flag reaches the critical-error path here only when IsNotValidation is also
        ' True.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      BusinessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Skips controls whose TabStop is False by calling itself from the skipped control. The
    ''' counter stops runaway chains: starting at 0, the 51st nested call exceeds the limit of 50
    ''' and returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      'get the next control
      Dim content As System.Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)
      'if it's not tabstop, call recursively
      If content IsNot Nothing AndAlso content.TabStop = False Then
        'get the next control based on the invisible control
        Return GetNextControl(content, True, currentIndex, limit)
      Else
        Return content
      End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' Passes tabStopOnly, nested and wrap as True, so focus skips non-tab-stop controls, enters
      ' child containers and wraps past the last control.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the screen itself selects its first tab-stop control.
      Screen.SelectNextControl(Screen, True, True, True, True)
      If TypeOf Screen.ActiveControl Is Controls.TextBoxes.NonMaskedTextBox Then
        ' Resets the text selection when the first control is this text box type.
        CType(Screen.ActiveControl, Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

  End Class
End Namespace
