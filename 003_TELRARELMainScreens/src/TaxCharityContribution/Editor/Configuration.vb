' Runs the US non-cash charitable contribution editor dialog. Initialise checks the user's
' permission, sizes and titles the dialog, and builds the Fields, DataBinder, BusinessLogic,
' Controller and View parts, each holding this instance so they share its flags and cached data.
' ShowScreen empties the cached screen data, calls Refresh, sets the save button as the accept
' button and records the date pickers' initial values. Refresh reloads controls only when needed,
' then reapplies permissions and state and sets focus. Errors during setup or refresh set the
' abort flag and are reported to the main form.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxCharityContribution.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Private _SpawnParameters As SpawnParameters
	'Controller Methods
	Friend Property IsCloseOnSave As Boolean = True
	Friend Property IsResetOnSave As Boolean = False
	'End Controller
	Public Property SpawnParameters() As SpawnParameters
		Get
			Return _spawnParameters
		End Get
		Set(ByVal value As SpawnParameters)
			_spawnParameters = value
		End Set
	End Property
	
	''' <summary>
	''' Declared without a type, so it returns Object and calls such as Screen.ActiveControl or
	''' Screen.GetNextControl are bound late against DialogForm.
	''' </summary>
	Friend ReadOnly Property Screen
		Get
			Return DialogForm
		End Get
	End Property
	#Region "Configuration Overrides"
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
			Return CType(_fields, Fields)
		End Get
	End Property
	#End Region
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			' Matches by control name, so it depends on the cancel control being named exactly
			' CancelButton.
			Return Me.Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property
	Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
		Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
		' Clearing IsInitialised makes the next Refresh reload every control, and clearing the
		' abort flag stops an earlier failure from being reported again.
		Me.IsInitialised = False
		Me.ClearAbortAndClose()
		Me.DialogWidth = 620
		Me.DialogHeight = 632
		Me.ScreenName = "TaxCharityContribution.Editor"
		Me.ScreenTitle = "US Non-Cash Charitable Contribution"
		
		' Checked before any part is built, so a denied user leaves the screen with none of them
		' created.
		If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
			Me.AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
			Exit Sub
		End If
		
		Try
			' Each part is created only if absent. Controller subscribes to events on Fields and
			' BusinessLogic in its constructor, so it must be created after both.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)
   
		Catch ex As Common.Structures.ScreenDataException
			Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Me.SetAbortAndClose(ex)
		Finally
			If Me.IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub

	''' <summary>
	''' Each control and its label apply their own configured permission type; MainCancelButton is
	''' not in the list.
	''' </summary>
	Public Overrides Sub ApplyInitialPermissions()
		Dim fields = Me.Fields
		fields.CharityNameTextBox.ControlPermissions.ApplyPermissionType()
		fields.CharityNameTextBox_Label.ControlPermissions.ApplyPermissionType()
		fields.CostAmtTextBox.ControlPermissions.ApplyPermissionType()
		fields.CostAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
		fields.DonationDateDatePicker.ControlPermissions.ApplyPermissionType()
		fields.DonationDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
		fields.FairMarketValueTextBox.ControlPermissions.ApplyPermissionType()
		fields.FairMarketValueTextBox_Label.ControlPermissions.ApplyPermissionType()
		fields.NotesTextBox.ControlPermissions.ApplyPermissionType()
		fields.NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
		fields.PropertyAcquiredDateDatePicker.ControlPermissions.ApplyPermissionType()
		fields.PropertyAcquiredDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
		fields.CharityFullAddressTextBox.ControlPermissions.ApplyPermissionType()
		fields.CharityFullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
		fields.Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
		fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
		fields.MainDeleteButton.ControlPermissions.ApplyPermissionType()
	End Sub

	Public Overrides Sub ShowScreen()
		' With IsInitialised still False, emptying the cache here lets the following Refresh
		' reload all controls from the data layer.
		WFSV.IsSuppressEvents = True
		SCREENDATA.CacheItem = Nothing
		WFSV.IsSuppressEvents = False

		Me.Refresh()
		Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
		' Taken after Refresh so the date pickers record the loaded values as their initial ones;
		' IsInitialised is set last so that the Refresh above counted as a first load.
		Me.DataBinder.SetControlInitialValues()
		Me.IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()
		Try
			' Controls reload on first load, when the binder has unsaved changes, or when the
			' cached data is invalid; an initialised, clean screen with valid data keeps its
			' current values.
			If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
				_dataBinder.RefreshControls()
			End If
			Me.IsContentShowing = True
			_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
			_businessLogic.RefreshState()
			SelectInitialControl()
			If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
		
		Catch ex As Common.Structures.ScreenDataException
			Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Me.SetAbortAndClose(ex)
		Finally
			' Unlike Initialise, only failures that are not validation failures reach the critical
			' error handler.
			If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub
	
	Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		Return _view.CreateScreen
	End Function
	
	Public Overrides Sub KeyDown(key as System.Windows.Forms.KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub
	
	Public Overrides Sub SelectInitialControl()
		If Me.InitialControl IsNot Nothing Then
			Me.InitialControl.Focus()
			Me.InitialControl.Select()
		Else
			'CSERVER-2136
			SelectFirstControl()
		End If
	End Sub
	
	''' <summary>
	''' Walks the tab order from currentControl, recursing past any control whose TabStop is False;
	''' currentIndex counts the calls, so with the default limit of 50 the first call has index 1
	''' and the 51st returns Nothing.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
		currentIndex += 1
		If currentIndex > limit Then
			'the control search has exceeded the specified depth
			Return Nothing
		End If

		Dim result = CType(Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

		If result IsNot Nothing AndAlso result.TabStop = False Then
			'when next control is not in the tab order continue to search the next control in the tab order recursively.
			Return GetNextControl(currentControl:=result, isForward:=True, currentIndex:=currentIndex, limit:=limit)
		End If

		Return result
	End Function

	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	''' <summary>
	''' Starting from the form itself, the wrapping tab-stop search lands on the first focusable
	''' control; if that is a NonMaskedTextBox, its selection is reset.
	''' </summary>
	Friend Sub SelectFirstControl()
		'CSERVER-2136
		Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
			CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
		End If
	End Sub
End Class
End Namespace
