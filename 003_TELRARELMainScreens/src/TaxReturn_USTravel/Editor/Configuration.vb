' Builds and runs the editor screen titled "Trips Back to the US". Configuration creates the
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers in Initialise,
' passing each one the configuration itself, but only when the user's permission for the security
' group is not AccessDenied. Controller attaches the button, grid and combo box events to
' BusinessLogic handlers, so it has to be created after Fields and BusinessLogic. ShowScreen
' clears cached data and the grid, then calls Refresh, which rebinds controls when needed,
' refreshes grids, permissions and state, and then moves focus. Failures in Initialise or Refresh
' go to SetAbortAndClose.
Imports TELRAREL.Common.Constants
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxReturn_USTravel.Editor

Namespace TaxReturn_USTravel.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration


	#Region " VIEW, DATABINDER AND BUSINESS LOGIC, CUSTOMMETHODS "

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
		Friend Property IsCloseOnSave As Boolean	= False
		Friend Property IsResetOnSave As Boolean	= False


		''' <summary>
		''' Typed as Object, so the later calls through it (ActiveControl, GetNextControl,
		''' SelectNextControl) are late-bound and resolved at run time against the dialog form.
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
				Return CType(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' True only when the focused control's Name is exactly "CancelButton".
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Me.Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

	#End Region

	Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)


		' This cast runs before the Try, so a spawn-parameters object of another type fails here
		' and does not pass through SetAbortAndClose.
		Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

		' Resetting the flag makes the first Refresh rebind the controls without checking whether
		' they are dirty.
		Me.IsInitialised = False
		Me.ClearAbortAndClose()

		Me.DialogWidth = 620
		Me.DialogHeight = 525


		'SET THE SCREEN PROPERIES
		Me.ScreenName = "TaxReturn_USTravel.Editor"
		Me.ScreenTitle = "Trips Back to the US"


		If Not WFSV.CurrentUser.SecurityContext.GetPermissionType( "TDO Submissions"	)   = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then

			Try

				' Each helper is created only when it is still Nothing, so a repeated Initialise
				' reuses the instances and their event wiring. Fields comes first and
				' BusinessLogic comes before Controller because Controller's constructor reads
				' both of them to attach handlers.
				If _fields					Is Nothing 					Then _fields					= New Fields(Me)

				If _customMethods			Is Nothing 					Then _customMethods 			= New CustomMethods(Me)
				If _dataBinder				Is Nothing 					Then _dataBinder				= New DataBinder(Me)
				If _businessLogic			Is Nothing 					Then _businessLogic				= New BusinessLogic(Me)
				If _controller				Is Nothing 					Then _controller				= New Controller(Me)
				If _view 					Is Nothing 					Then  _view 					= New View(Me)

				' Runs only after every helper exists, so custom initialisation can reach any of
				' them.
				_customMethods.Initialise

			Catch ex As TELRAREL.Common.Structures.ScreenDataException
				' A ScreenDataException passes on its parameter text and user message. Other
				' exceptions supply only the exception object.
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText,	ex.UserErrorMessage	,   ,  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\Configuration.vb")

			Catch ex As exception
				Me.SetAbortAndClose(ex,,,,  ,  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\Configuration.vb")

			Finally
				' Reports a critical error to the main form once either catch has set the abort
				' flag.
				If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try

		Else
			' The denial carries a log message that names the group and a separate message for the
			' user.
			Me.AccessDenied( String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),   _
							"You do not have permission to access to this screen",  "Initialise")
		End If

	End Sub

	''' <summary>
	''' Applies the permission type held by each of the four controls' ControlPermissions.
	''' </summary>
	Public Overrides Sub ApplyInitialPermissions()

		With Me.Fields
			.USTravelYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
			.USTravelYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
			.Main_AddTaxTripButton.ControlPermissions.ApplyPermissionType
			.MainSaveButton.ControlPermissions.ApplyPermissionType
		End With

	End Sub


	Public Overrides Sub ShowScreen()

		' Cleared each time the screen is shown, so an earlier close-on-save request does not
		' carry over.
		_IsCloseOnSave = False



		'CLEAR CACHE STRUCTURES
		WFSV.IsSuppressEvents = True
		' Cached screen data, the combo box cache item and grid data are emptied while the
		' suppress flag is set. The flag is lowered before Refresh, so Refresh runs with it off.
		SCREENDATA.CacheItem = Nothing

		SCREENDATA.USTravelYNAnswerIDComboBox_CACHEITEM = Nothing
		GRID_DATA.CacheItem = Nothing

		Me.Fields.Grid.Clear()
		WFSV.IsSuppressEvents = False

		Me.Refresh()

		' With this set, pressing Enter on the form clicks the main save button.
		Me.DialogForm.AcceptButton = Me.fields.MainsaveButton.ButtonControl
		DataBinder.SetControlInitialValues()

		IsCloseOnSave = False 'THIS IS TO PREVENT THEW SCREEN CLOSING IF IT GETS A VALIDATION ERROR
		Me.IsInitialised = True 'BINDING IS DONE - NOW SET FLAG TO TRUE FOR COMMENT ABOVE.
	End Sub

	Public Overrides Sub Refresh()

			' Controls are rebound only when the screen is not yet initialised, the binder is
			' dirty or the screen data is invalid. IsContentShowing is set just before it is
			' tested, so the main-tab grid refresh runs on every call.
			Try
				'CHECK IF SCREEN IS DIRTY BEFORE REFRESH
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

				'APPLY CONTENT PANELS

				Me.IsContentShowing = True

				'IF FORM IS DIRTY DATABINDING SECTION REFRESHES GRIDS
				If Me.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(RalnoRo.WinForms.Constants.UserInteractionType.True, EventArgs.Empty)

				'IF THERE IS AN ERROR DO NOT REFRESH FORM STATE
				If Me.IsAbortAndClose Then Exit Sub 'This is checked in Try section, but refresh state could be making code updates that we don't want to do

				'REFRESH FORM STATE OPTION CODE
				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.True,)
				' State is refreshed after permissions, and focus is set only after both are done.
				_businessLogic.RefreshState()

				SelectInitialControl

				'REFRESH MENU COUNTS AND MESSAGE STRIP
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch ex As TELRAREL.Common.Structures.ScreenDataException
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText,	ex.UserErrorMessage	,   ,  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\Configuration.vb")

			Catch ex As exception
				Me.SetAbortAndClose(ex,,,,  ,  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTravel\TaxReturn_USTravel.Editor\Configuration.vb")

			Finally
				' Unlike Initialise, this reports a critical error only when IsNotValidation is
				' also true.
				If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try

	End Sub


	Public Overrides Function GetScreenView() As  RalnoRo.WinForms.Layout.Panels.LayoutPanel
		' The layout panel comes entirely from View.
		Return _view.CreateScreen
	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		' Key handling is forwarded to BusinessLogic.
		_businessLogic.KeyDown (key)
	End Sub

	Public Overrides Sub SelectInitialControl()

		' Focus is attempted on InitialControl, and the first tab stop is used when none is set.
		If Not Me.InitialControl Is Nothing Then
			Me.InitialControl.Focus
			Me.InitialControl.Select
			' CONTROL MAY BE IN ANOTHER (NOT ACTIVE FOR SCREEN STATE TAB - WHICH WILL MEAN IT CANNOT ACTUALLY FOCUS
		Else
			SelectFirstControl
		End If

	End Sub

	''' <summary>
	''' Recursive search that skips controls whose TabStop is false, counting calls in currentIndex.
	''' With the default limit of 50, the first call raises the index to 1, and if no tab stop has
	''' been found by call 51 the result is Nothing. It also returns Nothing when the form reports
	''' no next control.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control,  isForward As Boolean, Optional currentIndex as integer = 0, Optional limit As integer = 50) As Control
		currentIndex +=1
		If currentIndex > limit then
			Return Nothing
		Else
			Dim result As Control
			result = Me.Screen.GetNextControl (ctl:=currentControl,forward:=isForward)
			If Not result Is nothing AndAlso Not result.TabStop then Return GetNextControl(result, true, currentIndex, limit)
			Return  Result
		End If
	End Function


	''' <summary>
	''' Moves among tab stops only, includes nested children and wraps from the last control back to
	''' the first.
	''' </summary>
	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

		Me.Screen.SelectNextControl(ctl := currentControl,forward:= isForward, tabStopOnly:= True, nested:= True, wrap:= True)

	End Sub


	'DONE IN AN ATTEMPT TO BYPASS KEYPRESS BEING CONSUMED BY GRID - MIGHT HAVE TO GO (BUT BACKGROUND COLOUR OF FIRST CONTROL IS NOT SELECTED IF
	'WE DON"T DO THIS
	Friend Sub SelectFirstControl()
		' Starting from the form itself selects the first tab stop in tab order.
		Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=true , tabStopOnly:=True , nested:=True ,   wrap:=True)
		' A NonMaskedTextBox that receives focus here has its selection reset.
		If TypeOf(Me.Screen.ActiveControl) is  RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox then CType(Me.Screen.ActiveControl,  RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection

	End Sub

End Class


''' <summary>
''' Immutable set of six flags that can be set only through the constructor.
''' </summary>
Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property HasNoTaxTrip As Boolean
	Public ReadOnly Property IsNotValidNationality As Boolean
	Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
	Public ReadOnly Property USTravelYNAnswerID_IsNotYes As Boolean

	Public Sub New(Add As Boolean, Edit As Boolean, HasNoTaxTrip As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, USTravelYNAnswerID_IsNotYes As Boolean)
		Me.Add = Add
		Me.Edit = Edit
		Me.HasNoTaxTrip = HasNoTaxTrip
		Me.IsNotValidNationality = IsNotValidNationality
		Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
		Me.USTravelYNAnswerID_IsNotYes = USTravelYNAnswerID_IsNotYes
	End Sub
End Structure


''' <summary>
''' Holds no state. Its constructor only attaches handlers, so each new Controller adds another set
''' of handlers to the same controls.
''' </summary>
Public Class  Controller

#Region " CONSTRUCTOR "

	Public Sub New(config As Configuration)


		With config


			'FIELD CONTROL EVENT HANDLERS
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				AddHandler .Fields.Main_AddTaxTripButton.Click,   AddressOf .BusinessLogic.MAIN_ADDTAXTRIPBUTTON_Click
				' Grid button clicks and row double-clicks are both handled by BusinessLogic.
				AddHandler .Fields.Grid.ButtonClick,  AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				AddHandler .Fields.USTravelYNAnswerIDComboBox.SelectedValueChanged,  AddressOf .BusinessLogic.USTravelYNAnswerIDComboBox_SelectedValueChanged


		End With
	End Sub

#End Region

End Class
End Namespace
