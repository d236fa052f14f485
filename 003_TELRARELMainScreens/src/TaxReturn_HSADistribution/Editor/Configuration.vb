' Builds and hosts the HSA distribution editor screen. Initialise checks the TDO Submissions
' permission, then creates Fields, DataBinder, BusinessLogic, Controller and View, passing each
' this object so they share its fields, flags and dialog. ShowScreen clears cached screen data,
' refreshes, makes Save the accept button and records initial values. Refresh rebinds when needed,
' then asks BusinessLogic to recompute permissions and state. This class also owns the
' save-behaviour flags and the keyboard focus movement that BusinessLogic uses.
Imports System
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_HSADistribution.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Fields "

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _SpawnParameters As SpawnParameters
  Private _IsCloseOnSave As Boolean
  Private _IsResetOnSave As Boolean

#End Region

#Region " Public Properties "

  ''' <summary>
  ''' These defaults make a successful save close the dialog rather than reset or reload the screen.
  ''' </summary>
  Public Sub New()
    MyBase.New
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

#Region " Internal Properties "

  ''' <summary>
  ''' The property is typed Object, so members such as ActiveControl and SelectNextControl are
  ''' resolved at run time against the dialog form.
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
  ''' True only when the focused control's Name is exactly CancelButton.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

#Region " Initialisation "

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters

    IsInitialised = False
    ClearAbortAndClose()

    DialogWidth = 620
    DialogHeight = 284

    ScreenName = "TaxReturn_HSADistribution.Editor"
    ScreenTitle = "Health Savings Account Distributions"

    ' A denied user stops here, before any part is created, so the parts are not built on this
    ' call.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
      AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have " &
                   "permission to access to this screen")
      Return
    End If

    Try
      ' Each part is created only if it is missing, so calling Initialise again keeps the existing
      ' objects and their state.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

    Catch sdx As ScreenDataException
      SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  ''' <summary>
  ''' The prior-year amount box and the labels get their permissions applied only here; RefreshState
  ''' never changes them.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .HSADistributionExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
      .HSADistributionExpenseAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .HSADistributionPriorYearExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
      .HSADistributionPriorYearExpenseAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .HSADistributionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .HSADistributionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

#End Region

#Region " Refresh "

  Public Overrides Sub ShowScreen()
    ' Events are suppressed only while the two caches are cleared, and they are turned back on
    ' before Refresh runs.
    WFSV.IsSuppressEvents = True

    'to clear all the cache item.
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM = Nothing

    WFSV.IsSuppressEvents = False
    Refresh()

    'Focus and select the default button
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

    'Set initial binded values
    DataBinder.SetControlInitialValues()

    ' IsInitialised is set last, after the initial values are recorded, so later Refresh calls
    ' skip rebinding unless the binder is dirty or SCREENDATA is no longer valid.
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    ' Controls are rebound on the first show, after edits, or when the screen data is invalid;
    ' otherwise the bound values are left alone. Permissions and state are recomputed on every
    ' refresh.
    Try
      'Rebind when not initialised and
      If Not IsInitialised OrElse _dataBinder.IsDirty _
        OrElse Not SCREENDATA.IsValid() Then

        _dataBinder.RefreshControls()
      End If

      IsContentShowing = True

      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initializing)
      _businessLogic.RefreshState()

      'Set the initial focus
      SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch sdx As ScreenDataException
      SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike the BusinessLogic handlers, this shows the critical error only when IsNotValidation
      ' is also True.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

#End Region

#Region " Event Triggers "

  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    'Set the initial focus
    If Not InitialControl Is Nothing Then
      InitialControl.Focus()
      InitialControl.Select()

    Else
      SelectFirstControl()
    End If
  End Sub

#End Region

#Region " Selection "

  Friend Shadows Function GetNextControl(currentControl As Control, isForward As Boolean,
                          Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    ' currentIndex counts calls: the first call makes it 1, and once it passes limit (51 with the
    ' default 50) Nothing is returned, which bounds the search for a tab stop. Nothing is also
    ' returned when the form gives no next control.
    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    End If

    Dim NextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    'Get next control recursively until a tabstop is reached
    If Not NextControl Is Nothing Then
      If Not NextControl.TabStop Then
        Return GetNextControl(NextControl, True, currentIndex, limit)
      Else
        Return NextControl
      End If
    End If
  End Function

  Friend Shadows Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Only tab-stop controls, nested ones included, can be chosen, and the search wraps from the
    ' last control to the first.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab stop; if that is a NonMaskedTextBox, its
    ' selection is then reset.
    Screen.SelectNextControl(Screen, True, True, True, True)
    If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      Screen.ActiveControl.ResetSelection()
    End If
  End Sub

#End Region

End Class
End Namespace
