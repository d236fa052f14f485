' Sets up and drives the US expense editor dialog. Initialise checks the user's permission for the
' TDO Submissions group, then builds Fields, DataBinder, BusinessLogic, Controller and View in
' that order, because the Controller constructor reads Fields and BusinessLogic to wire events.
' ShowScreen clears the cached screen data and calls Refresh while IsInitialised is still False,
' so the DataBinder does its full reset-and-load pass before the flag is set. Refresh, KeyDown and
' the focus helpers then hand work to the DataBinder and BusinessLogic, and any failure is turned
' into an abort-and-close.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace TaxExpense_USExpense.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Properties"

    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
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

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Friend ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' Compares the active control's Name with the literal CancelButton, so renaming that button
    ''' makes this stop matching.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

    ''' <summary>
    ''' The abort flag and IsInitialised are cleared before the dialog is sized, so a reused
    ''' Configuration starts from a clean state.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      IsInitialised = False
      ClearAbortAndClose()
      DialogWidth = 620
      DialogHeight = 313
      ScreenName = "TaxExpense_USExpense.Editor"
      ScreenTitle = "US Expense"

      ' An Access Denied permission on the group skips building the helpers entirely; any other
      ' permission type proceeds.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", $"You do not have permission to access to this screen")
      Else
        Try

          ' Each helper is created only if missing, so calling Initialise again reuses the
          ' existing objects and the Controller does not attach its event handlers a second time.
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

        Catch e As ScreenDataException
          ' The cache error's parameter text and user message are passed on so the failure report
          ' carries the data-layer details.
          SetAbortAndClose(e, e.Message, e.CacheItemException.ParameterText, e.CacheItemException.UserErrorMessage)
        Catch e As Exception
          SetAbortAndClose(e)
        Finally
          ' Runs whether or not an exception occurred, so the critical-error report fires for any
          ' abort flagged during setup.
          If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
      End If

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
        .ExpenseAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
        .OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
        .OtherExpenseTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PriorYearExpenseAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
        .PriorYearExpenseAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
        .ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .ExpenseTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Both cached items are cleared with WFSV.IsSuppressEvents set, and the flag is switched off
      ' again before Refresh runs.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      Refresh()

      MyBase.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      _dataBinder.SetControlInitialValues()
      ' Set only after the first Refresh, which is what makes that Refresh take the DataBinder's
      ' first-run path of clearing every field.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Controls are reloaded on the first pass, while the binder is dirty, or when SCREENDATA
        ' reports itself invalid; otherwise the current values are kept and only permissions,
        ' state and focus are refreshed.
        If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid()) Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.RefreshScreen)

        _businessLogic.RefreshState()

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch e As ScreenDataException
        SetAbortAndClose(e, e.Message, e.CacheItemException.ParameterText, e.CacheItemException.UserErrorMessage)
      Catch e As Exception
        SetAbortAndClose(e)
      Finally
        ' Unlike Initialise, the critical-error report here also requires IsNotValidation to be
        ' True.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub


    Public Overrides Function GetScreenView() As LayoutPanel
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
    ''' Skips controls whose TabStop is False by recursing from each one found. currentIndex counts
    ''' the calls: with the defaults, the first call uses index 1 and the call that reaches index 51
    ''' returns Nothing, so at most 50 lookups are made.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1

      If currentIndex > limit Then
        Return Nothing
      End If

      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Else
        Return nextControl
      End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starting from the form itself with wrap on selects the first tab-stop control in tab order.
    ''' If that control is a NonMaskedTextBox, its selection is also reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub

  End Class

End Namespace
