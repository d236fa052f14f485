' Sets up and drives the US tax payments editor screen. Initialise checks the user's permission,
' then builds the fields, custom methods, data binder, business logic, controller and view,
' passing each this same configuration so they all share its state. ShowScreen clears cached data
' and both payment grids with events suspended, then calls Refresh. Refresh reloads controls when
' needed, refreshes the grids, permissions and state, and sets focus. Errors in Initialise and
' Refresh go through SetAbortAndClose, and an abort is reported to the main form.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Namespace TaxReturn_USTaxPaid.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	Public Sub New()
		MyBase.New()

	End Sub
#Region " Critical - do not move this declaration! "

	''' <summary>
	''' These are created once in Initialise and exposed through the read-only properties below;
	''' they stay Nothing until then or if the permission check fails.
	''' </summary>
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Private _customMethods As CustomMethods

#End Region

	Private _SpawnParameters As SpawnParameters
	Public Overloads Property SpawnParameters() As SpawnParameters
		Get
			Return _SpawnParameters
		End Get
		Set(value As SpawnParameters)
			_SpawnParameters = value
		End Set
	End Property
	Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
	Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
		Get
			Return _CustomMethodResult
		End Get
		Set(value As TELRAREL.Common.Structures.ICustomMethodResult)
			_CustomMethodResult = value
		End Set
	End Property

	Private _IsCloseOnSave As Boolean = False
	Friend Property IsCloseOnSave As Boolean
		Get
			Return _IsCloseOnSave
		End Get
		Set(value As Boolean)
			_IsCloseOnSave = value
		End Set
	End Property
	Private _IsResetOnSave As Boolean = False
	Friend Property IsResetOnSave As Boolean
		Get
			Return _IsResetOnSave
		End Get
		Set(value As Boolean)
			_IsResetOnSave = value
		End Set
	End Property


	''' <summary>
	''' Typed as Object, so calls such as ActiveControl and GetNextControl on it are late-bound
	''' against whatever DialogForm holds.
	''' </summary>
	Friend ReadOnly Property Screen As Object
		Get
			Return Me.DialogForm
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
			' _fields comes from the base class and is cast to this screen's Fields type.
			Return CType(_fields, Fields)
		End Get
	End Property

	''' <summary>
	''' Matches the focused control by its name alone.
	''' </summary>
	Friend ReadOnly Property IsCancelButtonActive() As Boolean
		Get
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

	Friend ReadOnly Property CustomMethods As CustomMethods
		Get
			Return _customMethods
		End Get
	End Property

	Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

		' Mandatory
		Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

		' Both flags are reset so a repeated Initialise starts from a clean state.
		Me.IsInitialised = False
		Me.ClearAbortAndClose()
		'----- Development: Please ensure that these are set to the correct values ----

		Me.DialogWidth = 620
		Me.DialogHeight = 911
		Me.ScreenName = "TaxReturn_USTaxPaid.Editor"
		Me.ScreenTitle = "US Tax Payments"


		'--------------------------------------------------------------------
		'------ RalnoRo Permission Handling - Do not change this code!---
		'--------------------------------------------------------------------
		If Not (WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) <> PermissionType.AccessDenied) Then
			AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
			Return
		End If
		'----- End of RalnoRo Permission Handling Code -----

		Try
			' Each component is created only if missing, so a second Initialise reuses them. The
			' order matters because the Controller constructor attaches handlers from Fields and
			' BusinessLogic.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
			If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
			If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
			If (_controller Is Nothing) Then _controller = New Controller(Me)
			If (_view Is Nothing) Then _view = New View(Me)
			' Runs only after every component exists.
			_customMethods.Initialise()
		Catch ex As Common.Structures.ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch e As Exception
			SetAbortAndClose(e)
		Finally
			' Runs whether or not a catch fired, so an abort flagged by either catch is reported
			' here.
			If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
		End Try

	End Sub

	Public Overrides Sub ApplyInitialPermissions()
		' Applies permissions to each combo box and text box with its label, and to the add and
		' save buttons; MainCancelButton is left out.
		With Fields

			.IRSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.IRSYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

			.USStateTaxYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.USStateTaxYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

			.USTaxPriorYearOverpaymentAmtTextBox.ControlPermissions.ApplyPermissionType()
			.USTaxPriorYearOverpaymentAmtTextBox_Label.ControlPermissions.ApplyPermissionType()

			.USTaxYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.USTaxYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

			.Main_AddTaxPayment_USStateButton.ControlPermissions.ApplyPermissionType()
			.Main_AddTaxPayment_IRSButton.ControlPermissions.ApplyPermissionType()

			.MainSaveButton.ControlPermissions.ApplyPermissionType()

		End With
	End Sub

	Public Overrides Sub ShowScreen()
		WFSV.IsSuppressEvents = True  ' turn off event handling. otherwise this grid will be cleared 3 times up to reset TaxPayment_IRS grid
		' The cached items for the screen data and its three combo boxes are cleared here while
		' events are still off.
		SCREENDATA.CacheItem = Nothing
		SCREENDATA.IRSYNAnswerIDComboBox_CACHEITEM = Nothing
		SCREENDATA.USStateTaxYNAnswerIDComboBox_CACHEITEM = Nothing
		SCREENDATA.USTaxYNAnswerIDComboBox_CACHEITEM = Nothing
		TaxPayment_IRSGrid_DATA.CacheItem = Nothing
		Fields.TaxPayment_IRSGrid.Clear()
		TaxPayment_USStateGrid_DATA.CacheItem = Nothing
		Fields.TaxPayment_USStateGrid.Clear()
		WFSV.IsSuppressEvents = False

		Refresh()


		' Pressing Enter on the form now triggers the save button.
		CType(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Fields.MainSaveButton.ButtonControl

		DataBinder.SetControlInitialValues()

		' Reset on every show, so a close-on-save choice does not carry into the next display.
		IsCloseOnSave = False

		' Set last, so the Refresh call above still sees False and reloads the controls on first
		' show.
		IsInitialised = True


	End Sub

	Public Overrides Sub Refresh()

		Try
			' Controls reload if the screen is not yet initialised, the binder holds unsaved
			' changes, or the data is invalid. For example, on first show IsInitialised is False,
			' so controls always reload.
			If IsInitialised = False OrElse DataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
				DataBinder.RefreshControls()
			End If
			' The flag is set just before it is tested, so the grid refresh runs on every Refresh.
			Me.IsContentShowing = True
			If Me.IsContentShowing = True Then
				_businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
			End If
			' A grid refresh that flagged an abort skips the permission and state steps; Finally
			' still reports it.
			If IsAbortAndClose Then Return
			_businessLogic.Main_RefreshControlPermissions(UserInteractionType.NotSet, Nothing)
			_businessLogic.RefreshState()
			SelectInitialControl()

			If Common.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

		Catch e As Common.Structures.ScreenDataException
			SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			' An abort is reported only when IsNotValidation also holds.
			If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
		End Try

	End Sub
	Public Overrides Function GetScreenView() As LayoutPanel
		Return _view.CreateScreen()
	End Function
	Public Overloads Overrides Sub KeyDown(key As KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

	''' <summary>
	''' An explicitly set InitialControl wins; otherwise the first tab stop is used.
	''' </summary>
	Public Overrides Sub SelectInitialControl()
		If InitialControl IsNot Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstControl()
		End If
	End Sub

	''' <summary>Find the next control from a current control. Respect TabStop controls only.</summary>
	''' <param name="currentControl">The current control from which to define the next control.</param>
	''' <param name="isForward">The direction of control selection. True = iterate forward. False = iterate in reverse.</param>
	''' <returns>The Next Control</returns>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
		' Recurses past controls with TabStop False. Each step adds one to currentIndex, so with
		' the default limit of 50 the 51st call returns Nothing. Nothing is also returned when the
		' form has no next control.
		currentIndex += 1
		If currentIndex > limit Then Return Nothing
		Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
		If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, isForward, currentIndex, limit)
		Return ctl
	End Function


	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		' Wraps around, so moving past the last tab stop goes back to the first.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	Friend Sub SelectFirstControl()
		' Starting from the form itself selects its first tab stop. A text box that gets focus has
		' its selection reset.
		Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
	End Sub


End Class
End Namespace
