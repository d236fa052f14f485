' Hosts the US capital gains (non-property) editor dialog. It builds the fields, data binder,
' business logic, controller and view, then passes the framework's show, refresh, key and focus
' calls on to them. Initialise must run first. ShowScreen then calls Refresh while IsInitialised
' is still False, so the data binder resets the fields and loads the record named by the spawn
' parameters. Later refreshes reload only when the binder is dirty or the shared screen data is
' not valid, and any load failure becomes an abort-and-close that the main form reports.
Option Explicit On
Option Infer Off

Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace TaxReturn_USCapitalGainNonProperty.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


    ''' <summary>
    ''' Each component is created once in Initialise and reused on later calls, because creation is
    ''' skipped when the field is already set.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#Region "Core Methods"

    Public Sub New()

      MyBase.New()

    End Sub

    ''' <summary>
    ''' The dialog form typed as Object, so members reached through it, such as ActiveControl and
    ''' SelectNextControl, are resolved at run time.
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
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Compares by control name, so it depends on the cancel button's control being named exactly
    ''' CancelButton.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Clearing IsInitialised and any earlier abort flag sends a re-initialised screen through
      ' the full first-load path in Refresh and RefreshControls.
      IsInitialised = False

      ClearAbortAndClose()

      DialogWidth = 330
      DialogHeight = 226

      ScreenName = "TaxReturn_USCapitalGainNonProperty.Editor"
      ScreenTitle = "US Capital Gains (Non-Property)"

      ' Check Screen Level Permission 
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      ' Order matters here: Controller's constructor attaches handlers taken from Fields and
      ' BusinessLogic, so both must exist before it is created.
      Try
        If _fields Is Nothing Then _fields = New Fields(Me)
        If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
        If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
        If (_controller Is Nothing) Then _controller = New Controller(Me)
        If (_view Is Nothing) Then _view = New View(Me)

      Catch de As Common.Structures.ScreenDataException
        SetAbortAndClose(de, de.Message, de.ParameterText, de.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Any failure flagged by SetAbortAndClose in the Catch blocks is reported to the main form
        ' as a critical screen error.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .USCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .USCapitalGainNonPropertyYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' Events are suppressed while the cached record and answer list are cleared, so no handler
      ' reacts to the reset. The cleared cache is refilled by RefreshControls during the Refresh
      ' below, because IsInitialised is still False at that point.
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      ' Resets the ComboBox Cache Item
      SCREENDATA.USCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM = Nothing

      WFSV.IsSuppressEvents = False

      Refresh()

      ' Pressing Enter in the dialog triggers the save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      _dataBinder.SetControlInitialValues()

      ' Set last, so the Refresh above ran the first-load branch of RefreshControls.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        ' Controls are reloaded on first show, after the binder marked data as changed, or when
        ' the shared screen data is no longer valid. Otherwise the current control values are
        ' kept.
        If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid())) Then _dataBinder.RefreshControls()

        IsContentShowing = True

        ' Permissions are applied after the data load and before RefreshState and the initial
        ' focus.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.AfterDataLoad, Nothing)

        _businessLogic.RefreshState()
        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch de As Common.Structures.ScreenDataException
        SetAbortAndClose(de, de.Message, de.ParameterText, de.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Unlike Initialise, a critical error is raised here only for aborts that are not
        ' validation failures.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel

      Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()

      ' Falls back to the first tab stop when no initial control was chosen.
      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

#End Region

    ''' <summary>
    ''' Steps through the tab order from currentControl and recurses to skip controls whose TabStop
    ''' is False. currentIndex counts the calls, so with the default limit of 50 the 51st call
    ''' returns Nothing instead of looping forever on a screen with no tab stops.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      currentIndex += 1

      If currentIndex > limit Then Return Nothing

      Dim nextControl As Control = CType(Screen.GetNextControl(currentControl, isForward), Control)

      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(nextControl, True, currentIndex, limit)
      End If

      Return nextControl

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself with wrapping on selects the first tab-stop control on the
      ' screen.
      Screen.SelectNextControl(Screen, True, True, True, True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
    End Sub
  End Class

End Namespace
