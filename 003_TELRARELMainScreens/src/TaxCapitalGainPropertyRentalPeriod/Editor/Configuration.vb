' Central hub for the rental-period editor: it holds the screen's Fields, DataBinder,
' BusinessLogic, Controller and View and passes itself to each of them. Initialise checks access,
' sets the dialog's size and titles, and creates these parts once, with Controller after Fields
' and BusinessLogic because it wires their events together. ShowScreen then clears the cached
' screen data, runs Refresh, makes Enter press the save button and marks the screen initialised.
' Refresh reloads controls when needed and recomputes permissions, state and focus, while the
' navigation helpers move focus through tab stops.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TaxCapitalGainPropertyRentalPeriod.Editor
Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

  '~~ View
  Private _view As View

  '~~ DataBinder
  Private _dataBinder As DataBinder

  '~~ BusinessLogic
  Private _businessLogic As BusinessLogic

  '~~ Controller
  Private _controller As Controller

  ''' <summary>
  ''' Cast from the ISpawnParameters passed to Initialise; the save handler writes the record ID
  ''' back into it.
  ''' </summary>
  Public Property SpawnParameters As SpawnParameters

  ''' <summary>
  ''' By default a successful save closes the dialog, and IsResetOnSave instead reloads the screen
  ''' after saving.
  ''' </summary>
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

#Region "Properties"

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
  ''' Typed view of the base class's _fields, which Initialise fills with this screen's Fields.
  ''' </summary>
  Friend ReadOnly Property Fields As Fields
    Get
      Return CType(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Can be called again: IsInitialised and the abort state are cleared each time, and components
  ''' are created only if still Nothing, so a later call reuses them.
  ''' </summary>
  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

    '//-- Stops the spawn from being called incorrectly
    IsInitialised = False

    '//-- Clear any properties that will prevent spawning of screen
    ClearAbortAndClose()

    DialogWidth = 420
    DialogHeight = 284
    ScreenName = "TaxCapitalGainPropertyRentalPeriod.Editor"
    ScreenTitle = "Real Property Rental Period"

    '//-- Check if has permission to open screen
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.Deny Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
      Return
    End If

    Try

      '//-- Initialise Fields
      If _fields Is Nothing Then
        _fields = New Fields(Me)
      End If

      '//-- Initialise DataBinder
      If _dataBinder Is Nothing Then
        _dataBinder = New DataBinder(Me)
      End If

      '//-- Initialise BusinessLogic
      If _businessLogic Is Nothing Then
        _businessLogic = New BusinessLogic(Me)
      End If

      '//-- Initialise Controller
      If _controller Is Nothing Then
        ' Must follow Fields and BusinessLogic, since its constructor attaches handlers to both.
        _controller = New Controller(Me)
      End If

      '//-- Initialise View
      If _view Is Nothing Then
        _view = New View(Me)
      End If

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  ''' <summary>
  ''' Applies the configured permission to each editable control, its label, and the Save and Delete
  ''' buttons; Cancel is not included.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .EndDateDatePicker.ControlPermissions.ApplyPermissionType()
      .EndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .PropertyShortAddressTextBox.ControlPermissions.ApplyPermissionType()
      .PropertyShortAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
      .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
      .StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    '//-- supress issues with resetting the Binding Source
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    WFSV.IsSuppressEvents = False

    ' Runs while IsInitialised is still False, so the controls are always loaded from data on
    ' first show.
    Refresh()

    ' Enter on the form triggers the save button.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DataBinder.SetControlInitialValues()
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      '//-- Check if screen (screens controls) has any data, if not then get it
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If

      '//-- Data Binding
      IsContentShowing = True

      '//-- Control Permissions
      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ControlRefresh)

      ' Must follow the permission refresh; see RefreshState.
      _businessLogic.RefreshState()

      '//-- set the screen focus
      SelectInitialControl()

      '//-- Refresh parent menu count
      If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike the other handlers, this raises a critical error only when IsNotValidation also
      ' holds.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

#Region "Key Events"

  ''' <summary>
  ''' All key handling lives in BusinessLogic.KeyDown.
  ''' </summary>
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

#End Region

#Region "Navigation"

  Public Overrides Sub SelectInitialControl()
    ' Prefers the explicitly set initial control and otherwise focuses the first tab stop.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub


  ''' <summary>
  ''' Walks recursively past controls without TabStop, with currentIndex counting the calls. Once
  ''' the count passes limit (50 by default) it returns Nothing, so the 51st recursive call stops
  ''' the search. It also returns Nothing when the form has no next control.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    '//-- get next control
    currentIndex += 1

    '//-- ensure we can break out of endless loop 
    If currentIndex > limit Then
      Return Nothing
    End If

    Dim nextControl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

    If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
      Return GetNextControl(nextControl, isForward, currentIndex, limit)
    Else
      Return nextControl
    End If
  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Chooses only tab-stop controls, including nested ones, and wraps at either end, so F7 and F8
    ' always land on a control when one exists.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab stop.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    ' When the first control is this text box type, its ResetSelection is called.
    If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
      CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

End Class
End Namespace
