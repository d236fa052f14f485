' Configures and drives an editor screen for non-US self-employment income on a tax return, built
' on the framework's base Configuration. Initialise checks a security permission, then creates the
' screen's collaborators, each handed this Configuration so they can reach one another through its
' properties. ShowScreen clears cached screen data with events suppressed, then calls Refresh,
' which rebinds controls and refreshes the grid, permissions, state and focus. State is an
' immutable set of flags, and Controller routes control events to BusinessLogic handlers.
Option Explicit On

Namespace TaxReturn_NonUSSelfEmployment.Editor

	Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

		Public Property SpawnParameters As SpawnParameters

		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

		''' <summary>
		''' Both flags start False; ShowScreen sets IsCloseOnSave back to False on every show.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = False
		Friend Property IsResetOnSave As Boolean = False

		Public Sub New()
		End Sub

		''' <summary>
		''' DialogForm is returned as Object, so calls such as ActiveControl, GetNextControl and
		''' SelectNextControl on Screen are resolved late at run time.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return DialogForm
			End Get
		End Property

		Friend ReadOnly Property BusinessLogic As TELRAREL.Main.Screens.TaxReturn_NonUSSelfEmployment.Editor.BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

		Friend ReadOnly Property DataBinder As TELRAREL.Main.Screens.TaxReturn_NonUSSelfEmployment.Editor.DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

		Friend ReadOnly Property Fields As TELRAREL.Main.Screens.TaxReturn_NonUSSelfEmployment.Editor.Fields
			Get
				' Casts the base class's _fields to this screen's Fields type; it is Nothing until
				' Initialise has created it.
				Return CType(_fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As TELRAREL.Main.Screens.TaxReturn_NonUSSelfEmployment.Editor.CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			IsInitialised = False
			ClearAbortAndClose()
			' Dialog size and names are reset on every Initialise, before the permission check, so
			' they are set even when access is denied.
			DialogWidth = 1020
			DialogHeight = 531
			ScreenName = "TaxReturn_NonUSSelfEmployment.Editor"
			ScreenTitle = "Non-US Self-Employment Income"
			' A Denied permission returns before any collaborator is built, so Fields,
			' BusinessLogic and the others stay Nothing in that case.
			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.Denied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
				Return
			End If
			Try
				' Each object is created only when still Nothing, so a later Initialise reuses the
				' existing ones. Order matters: Controller's constructor reads Fields and
				' BusinessLogic, so both must already exist.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
				' Runs only after every collaborator exists, since CustomMethods may reach the
				' others through this Configuration.
				_customMethods.Initialise()
			Catch Ex As Common.Structures.ScreenDataException
				SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
			Catch Ex As Exception
				SetAbortAndClose(Ex)
			Finally
				' Runs whether the failure came through either Catch or was set earlier by
				' ClearAbortAndClose's counterpart, reporting any abort to the main form.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.NonUSSelfEmploymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.Main_AddTaxSelfEmployment_NonUSButton.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' Events are suppressed while caches and the grid are cleared, so handlers such as
			' SelectedValueChanged do not react to the half-cleared state.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.NonUSSelfEmploymentYNAnswerIDComboBox_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			WFSV.IsSuppressEvents = False
			' IsInitialised is still False here (Initialise set it False), so this first Refresh
			' always reloads the controls.
			Refresh()
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DataBinder.SetControlInitialValues()
			IsCloseOnSave = False
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded when the screen is not yet initialised, the binder holds
				' unsaved changes, or the screen data is no longer valid; otherwise the current
				' values are kept.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
				' IsContentShowing is set True just before the test, so the grid refresh always
				' runs.
				IsContentShowing = True
				If IsContentShowing Then
					_businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
				End If
				' A grid refresh that flagged an abort stops the remaining refresh steps.
				If IsAbortAndClose Then Return
				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
				_businessLogic.RefreshState()
				SelectInitialControl()
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			Catch Ex As Common.Structures.ScreenDataException
				SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
			Catch Ex As Exception
				SetAbortAndClose(Ex)
			Finally
				' The critical-error report needs both an abort and IsNotValidation to be True.
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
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
		''' Walks the tab order recursively, skipping controls whose TabStop is False. currentIndex
		''' counts the steps, so with the default limit of 50 the search gives up and returns
		''' Nothing on the 51st call.
		''' </summary>
		Friend Overloads Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean,
									Optional currentIndex As Integer = 0,
									Optional limit As Integer = 50) As Windows.Forms.Control
			currentIndex += 1
			If currentIndex > limit Then Return Nothing
			Dim nextControl As Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)
			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, True, currentIndex, limit)
			Else
				Return nextControl
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
			' Arguments after the direction are tabStopOnly, nested and wrap, all True, so
			' selection skips non-tab-stop controls, enters containers and wraps at the end.
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects the first tab-stop control on it.
			Screen.SelectNextControl(Screen, True, True, True, True)
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

	End Class

	''' <summary>
	''' Read-only snapshot of screen conditions; values can only be set through the constructor.
	''' </summary>
	Public Structure State
		Sub New(Add As Boolean, Edit As Boolean, HasNoTaxSelfEmployment_NonUS As Boolean, IsNotValidNationality As Boolean, NonUSSelfEmploymentYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean)
			_Add = Add
			_Edit = Edit
			_HasNoTaxSelfEmployment_NonUS = HasNoTaxSelfEmployment_NonUS
			_IsNotValidNationality = IsNotValidNationality
			_NonUSSelfEmploymentYNAnswerID_IsNotYes = NonUSSelfEmploymentYNAnswerID_IsNotYes
			_TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
		End Sub


		Private _Add As Boolean
		Private _Edit As Boolean
		Private _HasNoTaxSelfEmployment_NonUS As Boolean
		Private _IsNotValidNationality As Boolean
		Private _NonUSSelfEmploymentYNAnswerID_IsNotYes As Boolean
		Private _TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property Add As Boolean
			Get
    			Return _Add
			End Get
		End Property
		Public ReadOnly Property Edit As Boolean
			Get
    			Return _Edit
			End Get
		End Property
		Public ReadOnly Property HasNoTaxSelfEmployment_NonUS As Boolean
			Get
    			Return _HasNoTaxSelfEmployment_NonUS
			End Get
		End Property
		Public ReadOnly Property IsNotValidNationality As Boolean
			Get
    			Return _IsNotValidNationality
			End Get
		End Property
		Public ReadOnly Property NonUSSelfEmploymentYNAnswerID_IsNotYes As Boolean
			Get
    			Return _NonUSSelfEmploymentYNAnswerID_IsNotYes
			End Get
		End Property
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
			Get
    			Return _TaxReturnStatusID_IsFinal
			End Get
		End Property

	End Structure

	Public Class Controller

		''' <summary>
		''' Handlers are attached once per construction and no reference to config is kept.
		''' Initialise builds Controller only while _controller is Nothing, so one Configuration
		''' does not attach duplicates.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.Main_AddTaxSelfEmployment_NonUSButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXSELFEMPLOYMENT_NONUSBUTTON_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				AddHandler .Fields.NonUSSelfEmploymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSSelfEmploymentYNAnswerIDComboBox_SelectedValueChanged
			End With
		End Sub

	End Class

End Namespace
