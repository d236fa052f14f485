' Builds and coordinates the project copy editor screen. Initialise checks the user's Project Copy
' permission, then creates the fields, data binder, business logic, controller and view, handing
' each of them this object. ShowScreen clears the cached screen data, refreshes, makes the save
' button the accept button and loads initial values. Refresh reloads the controls when needed and
' then reapplies button permissions, state and initial focus. This class also passes key presses
' to the business logic and provides tab-order helpers over the dialog form.
Option Explicit On

Imports RalnoRo.WinForms.Settings

Namespace Project_Copy.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Public Property SpawnParameters As SpawnParameters

  Public Sub New()
  End Sub

  ''' <summary>
  ''' By default a successful save closes the dialog with an OK result; IsResetOnSave instead
  ''' refreshes the open screen after a save.
  ''' </summary>
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  ''' <summary>
  ''' Typed as Object, so calls made through it are late-bound and resolved on the dialog form at
  ''' run time.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return DirectCast(DialogForm, Object)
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

  Friend Shadows ReadOnly Property Fields As Fields
    Get
      Return DirectCast(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' Matches the active control by its Name being CancelButton, not by reference.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
    IsInitialised = False
    ClearAbortAndClose()

    DialogWidth = 420
    DialogHeight = 284
    ScreenName = "Project_Copy.Editor"
    ScreenTitle = "Project Rollover"
    ' Access Denied ends setup before any part is created, so all the parts stay Nothing.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Project Copy", False) = RalnoRo.WinForms.Security.PermissionType.Access_Denied Then
      Call AccessDenied($"User has Access Denied permission for Project Copy Security Group", $"You do not have permission to access to this screen", "Initialise")
    Else
      Try
        ' Each part is created only when it is missing, so repeated Initialise calls reuse the
        ' existing objects. A failure in one constructor skips the later ones and sets
        ' abort-and-close.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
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

      Catch es As Common.Structures.ScreenDataException
        SetAbortAndClose(es, es.Message, es.ParameterText, es.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\Configuration.vb", "Initialise")
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\Configuration.vb", "Initialise")
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End If

  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .ClientIDSelector.ControlPermissions.ApplyPermissionType()
      .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
      .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
      .CopyFromTaxYearComboBox.ControlPermissions.ApplyPermissionType()
      .CopyFromTaxYearComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CopyToTaxYearComboBox.ControlPermissions.ApplyPermissionType()
      .CopyToTaxYearComboBox_Label.ControlPermissions.ApplyPermissionType()


      .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

  ''' <summary>
  ''' Cached items are cleared with events suppressed so no handler reacts. Refresh then runs while
  ''' IsInitialised is still False, which forces the controls to reload.
  ''' </summary>
  Public Overrides Sub ShowScreen()
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing

    SCREENDATA.CopyFromTaxYearComboBox_CACHEITEM = Nothing

    SCREENDATA.CopyToTaxYearComboBox_CACHEITEM = Nothing

    WFSV.IsSuppressEvents = False
    Refresh()

    ' Pressing Enter triggers the save button.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DataBinder.SetControlInitialValues()

    IsInitialised = True


  End Sub

  Public Overrides Sub Refresh()
    Try
      ' Controls are reloaded when the screen is not yet initialised, has unsaved changes, or its
      ' screen data is no longer valid; otherwise the current values stay.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

        _dataBinder.RefreshControls()
      End If
      IsContentShowing = True

      ' Permissions are recomputed from the dirty flag, and then the state is recomputed and
      ' save's permissions reapplied, before focus moves.
      _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.IsNotSelected)

      _businessLogic.RefreshState()
      SelectInitialControl()

      If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
    Catch es As Common.Structures.ScreenDataException
      SetAbortAndClose(es, es.Message, es.ParameterText, es.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\Configuration.vb", "Refresh")
    Catch ex As Exception
      SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project_Copy\Project_Copy.Editor\Configuration.vb", "Refresh")
    Finally
      ' Unlike the business logic handlers, a critical error here also requires IsNotValidation.
      If IsAbortAndClose AndAlso IsNotValidation Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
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
  ''' Walks the tab order and skips controls without TabStop by calling itself, with currentIndex
  ''' counting the steps. Example: with the default limit of 50, the 51st call returns Nothing
  ''' without querying the form. A Nothing from the form also ends the walk.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    End If

    Dim result = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
    If result IsNot Nothing AndAlso Not result.TabStop Then
      Return GetNextControl(result, isForward, currentIndex, limit)
    Else
      Return result
    End If
  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab-stop control; if that is a non-masked
    ' text box, its text selection is then reset.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub
End Class
End Namespace
