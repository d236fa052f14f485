' Builds and runs the "Leaving the US" editor dialog. Initialise checks the user's security group,
' then creates the Fields, DataBinder, BusinessLogic, Controller and View helpers, each sharing
' this Configuration. ShowScreen clears the cached combo items, refreshes, sets the default button
' and loads initial values. Refresh rebinds controls only when needed, then reapplies permissions
' and state and sets focus. Failures in Initialise and Refresh go through SetAbortAndClose and end
' in MainForm.ScreenCriticalError. State is a read-only set of twelve flags that is filled only
' through its constructor.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Reporting.Parameters
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.ViewModels
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports Telerik.WinControls.Data

Namespace TaxReturn_DateLeftUS.Editor

	Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

		''' <summary>
		''' Each helper is created once by Initialise and reused on later calls, because every
		''' creation is guarded by an Is Nothing check.
		''' </summary>
		Private _view As View

		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		''' <summary>
		''' Set by Initialise with DirectCast, before its Try block, so an argument of another type
		''' throws there instead of reaching SetAbortAndClose.
		''' </summary>
		Public Property SpawnParameters As SpawnParameters

		''' <summary>
		''' By default a save closes the dialog and does not reset it; both flags are Friend, so
		''' other code in this assembly can change them.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = True

		Friend Property IsResetOnSave As Boolean = False

		#Region "Screen Specific"


		#End Region

		#Region "Constructors / Destructors etc..."

		''' <summary>
		''' DialogForm is returned as Object, so calls such as ActiveControl, GetNextControl and
		''' SelectNextControl on Screen are bound late, at run time.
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

		''' <summary>
		''' Hides the base Fields by casting the shared _fields to this screen's Fields type; it
		''' returns Nothing until Initialise has created it.
		''' </summary>
		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return DirectCast(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' True only when the focused control's Name equals "CancelButton" exactly.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
			' Resetting this makes the next Refresh rebind every control, since Refresh always
			' rebinds while IsInitialised is False.
			IsInitialised = False

			' Clearing the abort state first means the Finally block reacts only to failures
			' raised by this call.
			ClearAbortAndClose()
			DialogWidth = 620
			DialogHeight = 574

			ScreenName = "TaxReturn_DateLeftUS.Editor"
			ScreenTitle = "Leaving the US"

			#Region "Access Denied Security Group"
			' The permission check runs before any helper is created, so a denied user leaves
			' Initialise with no helpers built.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If
			#End Region

			Try
				#Region "Initialise"
				' Order matters: Controller's constructor attaches handlers through config.Fields
				' and config.BusinessLogic, so both must exist before it runs.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
				#End Region

			Catch sde As ScreenDataException
				' A ScreenDataException also passes its parameter text and user message on, while
				' any other exception passes only the exception itself.
				SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DateLeftUS\TaxReturn_DateLeftUS.Editor\Configuration.vb", "Initialise")
			Catch ex As Exception
				SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DateLeftUS\TaxReturn_DateLeftUS.Editor\Configuration.vb", "Initialise")
			Finally
				' Runs after either catch, so any abort set during this call is reported as a
				' critical screen error.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Each input control, its label, and the save button apply their own permission type; the
		''' cancel button is not included.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()

			With Fields

				#Region "Fields"

				.LivedInUSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.LivedInUSYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.SpouseLivedInUSYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.SpouseUSDepartureDateDatePicker.ControlPermissions.ApplyPermissionType()
				.SpouseUSDepartureDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

				.SpouseUSReturnDateDatePicker.ControlPermissions.ApplyPermissionType()
				.SpouseUSReturnDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

				.SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.SpouseUSReturnYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.USDepartureDateDatePicker.ControlPermissions.ApplyPermissionType()
				.USDepartureDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

				.USDepartureTextTextBox.ControlPermissions.ApplyPermissionType()
				.USDepartureTextTextBox_Label.ControlPermissions.ApplyPermissionType()

				.USReturnDateDatePicker.ControlPermissions.ApplyPermissionType()
				.USReturnDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

				.USReturnYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.USReturnYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()


				#End Region

				#Region "Buttons"

				.MainSaveButton.ControlPermissions.ApplyPermissionType()

				#End Region

			End With
		End Sub

		Public Overrides Sub ShowScreen()

			' Events are flagged as suppressed only while the screen-level cache and the four
			' combo caches are cleared.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.LivedInUSYNAnswerIDComboBox_CACHEITEM = Nothing
			SCREENDATA.SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM = Nothing
			SCREENDATA.SpouseUSReturnYNAnswerIDComboBox_CACHEITEM = Nothing
			SCREENDATA.USReturnYNAnswerIDComboBox_CACHEITEM = Nothing
			WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so this Refresh rebinds the controls; it is set
			' to True only at the end of ShowScreen.
			Refresh()

			' Pressing Enter in the dialog triggers the save button.
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

			DataBinder.SetControlInitialValues()

			IsInitialised = True

		End Sub

		Public Overrides Sub Refresh()

			Try
				' Controls are rebound on the first show, when the binder is dirty, or when the
				' screen data is invalid; otherwise they keep their current values.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
				IsContentShowing = True
				' Permissions are applied before the state refresh, and the initial control is
				' focused after both.
				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
				_businessLogic.RefreshState()
				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch sde As ScreenDataException
				SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DateLeftUS\TaxReturn_DateLeftUS.Editor\Configuration.vb", "Refresh")
			Catch ex As Exception
				SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_DateLeftUS\TaxReturn_DateLeftUS.Editor\Configuration.vb", "Refresh")
			Finally
				' Unlike Initialise, a critical error is reported only when IsNotValidation is
				' also true.
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Focuses an explicitly set InitialControl if there is one, otherwise the first tab stop.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		''' <summary>
		''' Walks the tab order recursively and skips controls whose TabStop is False. The counter
		''' starts at 0 and becomes 1 on the first call, so with limit 50 a 51st call returns
		''' Nothing and at most 50 candidates are examined. Nothing is also returned when there is
		''' no next control.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			currentIndex += 1
			If currentIndex > limit Then Return Nothing

			Dim nextControl As Control = DirectCast(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

			If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			Else
				Return nextControl
			End If

		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Only tab stops are visited, nested children are included, and the search wraps past
			' the last control.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()

			' Starting from the form itself selects the first tab stop in the dialog.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				' When the first control is a NonMaskedTextBox, its selection is reset after
				' focusing.
				DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If

		End Sub

		#End Region

		#Region "Screen Specific"

		#End Region

	End Class


	''' <summary>
	''' Immutable set of twelve flags, filled only by the constructor; a default instance has every
	''' flag False.
	''' </summary>
	Public Structure State

		Public Sub New(
						ByVal Add As Boolean,
						ByVal Edit As Boolean,
						ByVal InclSpouse_IsNo As Boolean,
						ByVal IsNotValidNationality As Boolean,
						ByVal IsProformaLivedInUS As Boolean,
						ByVal IsProformaSpouseLivedInUS As Boolean,
						ByVal LivedInUSYNAnswerID_IsNotYes As Boolean,
						ByVal SpouseLivedInUSYNAnswerID_IsNotYes As Boolean,
						ByVal SpouseUSReturnYNAnswerID_IsNotYes As Boolean,
						ByVal TaxReturnStatusID_IsFinal As Boolean,
						ByVal USReturnYNAnswerID_IsNotYes As Boolean,
						ByVal VersionNo_GreaterThan4 As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.InclSpouse_IsNo = InclSpouse_IsNo
			Me.IsNotValidNationality = IsNotValidNationality
			Me.IsProformaLivedInUS = IsProformaLivedInUS
			Me.IsProformaSpouseLivedInUS = IsProformaSpouseLivedInUS
			Me.LivedInUSYNAnswerID_IsNotYes = LivedInUSYNAnswerID_IsNotYes
			Me.SpouseLivedInUSYNAnswerID_IsNotYes = SpouseLivedInUSYNAnswerID_IsNotYes
			Me.SpouseUSReturnYNAnswerID_IsNotYes = SpouseUSReturnYNAnswerID_IsNotYes
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			Me.USReturnYNAnswerID_IsNotYes = USReturnYNAnswerID_IsNotYes
			Me.VersionNo_GreaterThan4 = VersionNo_GreaterThan4
		End Sub

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property InclSpouse_IsNo As Boolean
		Public ReadOnly Property IsNotValidNationality As Boolean
		Public ReadOnly Property IsProformaLivedInUS As Boolean
		Public ReadOnly Property IsProformaSpouseLivedInUS As Boolean
		Public ReadOnly Property LivedInUSYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property SpouseLivedInUSYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property SpouseUSReturnYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property USReturnYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property VersionNo_GreaterThan4 As Boolean

	End Structure

End Namespace
