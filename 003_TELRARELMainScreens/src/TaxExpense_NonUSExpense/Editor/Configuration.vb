' Sets up and drives the Non-US Expense editor dialog. Initialise checks the user's permission for
' the TDO Submissions group and fixes the dialog size and names. It then builds the fields, data
' binder, business logic, controller and view, handing each one this object as the shared hub
' through which they reach one another. ShowScreen clears the cached screen data and runs Refresh
' while IsInitialised is still False, so the binder resets and reloads every control; only
' afterwards is the screen marked initialised. Any exception during set-up or refresh goes to
' SetAbortAndClose and is reported to the main form as a critical error.
Option Explicit On

Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings

Namespace TaxExpense_NonUSExpense.Editor
Public Class Configuration
	Inherits WinForms.Base.Configuration

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	Public Property SpawnParameters As TaxExpense_NonUSExpense.Editor.SpawnParameters
	Friend Property IsCloseOnSave As Boolean = True
	Friend Property IsResetOnSave As Boolean = False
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
	''' True only when the focused control's Name is exactly "CancelButton".
	''' </summary>
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property
	Public Overrides Sub Initialise(parameters As Interfaces.ISpawnParameters)
		Me.SpawnParameters = CType(parameters, TaxExpense_NonUSExpense.Editor.SpawnParameters)
		' Cleared so that the first Refresh from ShowScreen rebuilds every control and the binder
		' resets the fields from the spawn parameters.
		IsInitialised = False
		ClearAbortAndClose()
		DialogWidth = 620
		DialogHeight = 342
		ScreenName = "TaxExpense_NonUSExpense.Editor"
		ScreenTitle = "Non-US Expense"

		' The check sits before the Try block, so a denied user leaves without the parts being
		' built and without the Finally raising a critical error.
		If (WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = WinForms.Security.PermissionType.AccessDenied) Then
			AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
			Exit Sub
		End If

		Try
			' Each part is created only if absent, so a repeated Initialise keeps the existing
			' instances.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
		End Try
	End Sub
	Public Overrides Sub ApplyInitialPermissions()
		With Fields
			.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
			.CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
			.ExpenseAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
			.OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
			.OtherExpenseTextTextBox_Label.ControlPermissions.ApplyPermissionType()
			.PriorYearExpenseAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
			.PriorYearExpenseAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
			.ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			.ExpenseTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()
			.MainDeleteButton.ControlPermissions.ApplyPermissionType()

		End With

	End Sub

	Public Overrides Sub ShowScreen()

		'Suppress Prevents Screen Data Being Cleared on On Inits when Cntrl are updated with ShowDialog
		WFSV.IsSuppressEvents = True

		SCREENDATA.CacheItem = Nothing
		SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
		SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = Nothing

		WFSV.IsSuppressEvents = False

		' IsInitialised is still False here, so this Refresh always rebuilds the controls before
		' the accept button is set and the screen is marked initialised.
		Refresh()

		DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

		DataBinder.SetControlInitialValues()

		IsInitialised = True
	End Sub
	Public Overrides Sub Refresh()
		Try
			' Controls are rebuilt on the first refresh, when the binder reports unsaved edits, or
			' when the cached screen data is no longer valid; otherwise the current values stay
			' and only permissions, state and focus are refreshed.
			If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid())) Then
				_dataBinder.RefreshControls()
			End If

			IsContentShowing = True

			_businessLogic.Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Refresh, Nothing)

			_businessLogic.RefreshState()

			SelectInitialControl()

			If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

		Catch ex As Common.Structures.ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			' Unlike Initialise, the critical error is raised only when IsNotValidation is also
			' True.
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

		If (InitialControl IsNot Nothing) Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstControl()
		End If

	End Sub
	''' <summary>
	''' Walks the form's tab order from currentControl and calls itself on each control whose
	''' TabStop is False; currentIndex counts the calls, so with the default limit of 50 the 51st
	''' call returns Nothing instead of recursing without end.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
		currentIndex += 1

		If (currentIndex > limit) Then
			Return Nothing
		End If

		Dim result As Control = Screen.GetNextControl(currentControl, isForward)

		If result IsNot Nothing AndAlso Not result.TabStop Then
			Return GetNextControl(result, True, currentIndex, limit)
		Else
			Return result
		End If
	End Function
	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		' The three True arguments keep to tab-stop controls, include nested children and wrap
		' from the last control back to the first.
		Screen.SelectNextControl(currentControl, isForward, True, True, True)
	End Sub
	Friend Sub SelectFirstControl()
		' Starting from the form itself selects its first tab-stop control; a plain text box that
		' gains focus then has its selection reset.
		Screen.SelectNextControl(Screen, True, True, True, True)

		If TypeOf Screen.ActiveControl Is WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
	End Sub
End Class
End Namespace
