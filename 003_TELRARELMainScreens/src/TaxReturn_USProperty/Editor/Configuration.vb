' Sets up one dialog screen: its size, titles and access check, then the helper objects that read
' and drive it. Initialise first rejects users denied the "TDO Submissions" permission, then
' builds Fields, DataBinder, BusinessLogic, Controller and View in that order, because the
' Controller's constructor reads the Fields and BusinessLogic already stored here. ShowScreen
' clears cached screen data, runs Refresh, makes the save button the form's accept button and
' loads initial values. Refresh only rebinds controls when the screen is new, dirty or holds
' invalid data, and then reapplies permissions, state and focus. Any failure sets the abort flag
' and hands the screen to the main form's critical-error handling.
Option Explicit On
Option Strict Off
Option Infer Off
Imports RalnoRo.WinForms.Layout.Panels
Imports System.Windows.Forms

Namespace TaxReturn_USProperty.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	Private _view as View
	Private _dataBinder as DataBinder
	Private _businessLogic as BusinessLogic
	Private _controller as Controller
	Private _SpawnParameters as SpawnParameters

#Region " I N I T I A L I S E "
	Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

		' DirectCast is outside the Try, so passing a different ISpawnParameters implementation
		' throws straight out of Initialise instead of setting the abort flag.
		_SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

#Region " Configuration Values - Adjust as needed "
		Me.IsInitialised = false
		' Clears any abort flag left from an earlier run, so the Finally below only reacts to
		' failures raised during this call.
		Me.ClearAbortAndClose()

		Me.DialogWidth  = 620     ' Window Width
		Me.DialogHeight = 487     ' Window Height
		Me.ScreenName  = "TaxReturn_USProperty.Editor"
		Me.ScreenTitle = "US Property"

		' Check Screen Permissions
		If (RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then
			Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
			' Exiting here is before the Try, so the Finally never runs and ScreenCriticalError is
			' not called for a denied user; IsInitialised stays False.
			Exit Sub
		End If

#End Region	' Configuration Values

		Try
#Region " Initialisation Code "
			'Screen Out the Fields
			if (Me._fields is nothing) then
				' Fields must exist first: the Controller built below reads Fields controls when
				' it attaches its handlers.
				me._fields = new Fields(Me)
			end if

			If (Me._dataBinder Is Nothing) Then
				Me._dataBinder = new DataBinder(Me)
			End If

			If (Me._businessLogic Is Nothing) Then
				Me._businessLogic = new BusinessLogic(Me)
			End If

			If (Me._controller Is Nothing) Then
				' Needs both Fields and BusinessLogic to be set already, since its constructor
				' binds their events and handler methods.
				Me._controller = new Controller(Me)
			End If

			If (_view Is Nothing) Then
				_view = New View(Me)
			End If
#End Region	' Initialisation Code

		Catch csex as TELRAREL.Common.Structures.ScreenDataException
			' The specific ScreenDataException is caught before the general Exception, so its user
			' message and parameter text reach SetAbortAndClose.
			Me.SetAbortAndClose(csex, csex.Message,  csex.ParameterText,  csex.UserErrorMessage)

		Catch ex as exception
			Me.SetAbortAndClose(ex)

		Finally
			' Critical Error: Cannot load Screen- so close
			If (Me.IsAbortAndClose) Then
				My.Forms.MainForm.ScreenCriticalError(Me)
			End If
		End Try

	End Sub
#End Region	' Initialisation End


	#Region " A P P L Y   I N I T I A L   P E R M I S S I O N S "

	Public Overrides Sub ApplyInitialPermissions()
		With Me.Fields
			' Each of the six inputs and its label is handled, followed by the save button, 13
			' calls in all.
			.USPropertyEnergySavingTextTextBox.ControlPermissions.ApplyPermissionType()
			.USPropertyEnergySavingTextTextBox_Label.ControlPermissions.ApplyPermissionType()
			.USPropertyEnergySavingYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.USPropertyEnergySavingYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.USPropertyFTBYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.USPropertyFTBYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.USPropertyPurchaseMonthComboBox.ControlPermissions.ApplyPermissionType()
			.USPropertyPurchaseMonthComboBox_Label.ControlPermissions.ApplyPermissionType()
			.USPropertyPurchaseYearComboBox.ControlPermissions.ApplyPermissionType()
			.USPropertyPurchaseYearComboBox_Label.ControlPermissions.ApplyPermissionType()
			.USPropertyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.USPropertyYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()

		End With
	End Sub

#End Region	' A P P L Y   I N I T I A L   P E R M I S S I O N S


	Public Overrides Sub ShowScreen()

		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

		' Set the main ScreenData to nothing
		SCREENDATA.CacheItem = Nothing
		' Set all linked screen keys to nothing
		SCREENDATA.USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM = Nothing
		' All five combo boxes lose their cached items, together with the main CacheItem above,
		' before any rebinding happens.
		SCREENDATA.USPropertyFTBYNAnswerIDComboBox_CACHEITEM = Nothing
		SCREENDATA.USPropertyPurchaseMonthComboBox_CACHEITEM = Nothing
		SCREENDATA.USPropertyPurchaseYearComboBox_CACHEITEM = Nothing
		SCREENDATA.USPropertyYNAnswerIDComboBox_CACHEITEM = Nothing
	
		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

		' IsInitialised is set True only at the end of this method, so on the first show after
		' Initialise this Refresh always takes the RefreshControls branch.
		Me.Refresh()

		' Set Save button as the Accept action button.
		CType(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

		Me.DataBinder.SetControlInitialValues()

		' Set Screen is initialised
		Me.IsInitialised = True

	End Sub


	Public Overrides Sub Refresh()

		Try
			' Refresh the Current Screen whenever made current.
			If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not(SCREENDATA.IsValid()) Then
				' Skipped when the screen is initialised, not dirty and the data is valid, leaving
				' user entries in place on re-show.
				_dataBinder.RefreshControls()
			End If

			Me.IsContentShowing = True

			' Set Control Permissions
			_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Edit)

			' Set State For whole screen
			_businessLogic.RefreshState()

			' Set focus by default to the first control on this page 
			Me.SelectInitialControl()

			If (TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount) Then
				My.Forms.MainForm.RefreshMenuItems()
			End If


		Catch csex as TELRAREL.Common.Structures.ScreenDataException
			Me.SetAbortAndClose(csex, csex.Message, csex.ParameterText, csex.UserErrorMessage)

		Catch ex as exception
			Me.SetAbortAndClose(ex)

		Finally
			' Unlike Initialise, the critical-error close also requires IsNotValidation.
			If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then	'Critical Error: Cannot load Screen- so close
				My.Forms.MainForm.ScreenCriticalError(Me)
			end if
		End Try

	End Sub


	Public Overrides Function GetScreenView() As LayoutPanel
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides sub SelectInitialControl()
		If (Me.InitialControl IsNot Nothing) Then
			Me.InitialControl.Focus()
			Me.InitialControl.Select()
		Else
			SelectFirstControl()
		End If
	End Sub

	''' <summary>
	''' Recursive search for the next control with TabStop set: each call adds one to currentIndex,
	''' and when it passes limit the result is Nothing. With the defaults, 50 consecutive controls
	''' without a tab stop give Nothing. A control that is Nothing is returned as it is.
	''' </summary>
	Friend Function GetNextControl(currentControl as System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
		currentIndex += 1
		If currentIndex > limit Then
			Return Nothing
		Else
			' Screen is typed Object, so this and the other Screen calls are late bound on
			' DialogForm under Option Strict Off.
			Dim temp As System.Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward) 
			If temp IsNot nothing andalso temp.TabStop=False Then
				Return GetNextControl(temp , True, currentIndex, limit)
			Else
				Return temp
			End If
		End If
	End Function
	
	Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
		' Arguments are forward flag, tab-stop controls only, include nested controls, and wrap
		' around at the end.
		Screen.SelectNextControl (currentControl, isForward, True, True, True)
	End Sub

	Friend Sub SelectFirstControl()
		' Starting from the form itself selects the first control in tab order that has a tab
		' stop.
		Screen.SelectNextControl (Screen, True, True, True, True)
		If TypeOf (Screen.ActiveControl) is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
			CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
		End If
	End Sub

	''' <summary>
	''' Returns DialogForm as Object, which lets callers use form members without a cast.
	''' </summary>
	Friend ReadOnly Property Screen As Object
		Get
			Return DialogForm
		End Get
	End Property

	' the following are used to improve sharing of enum and make code shorter in code behind.
	Friend Shadows ReadOnly Property Fields As Fields
		Get
			' Hides the base Fields member and casts the shared _fields, set in Initialise, to
			' this screen's Fields type.
			Return DirectCast(_fields,Fields)
		End Get
	End Property



	Friend ReadOnly Property BusinessLogic As BusinessLogic
		Get
			Return _businessLogic
		End Get
	End Property

	Friend ReadOnly Property IsCancelButtonActive() As Boolean
		Get
			' Matches on the active control's Name, so only a control literally named
			' "CancelButton" counts.
			Return Me.Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property


	Friend ReadOnly Property DataBinder As DataBinder
		Get
			Return _dataBinder
		End Get
	End Property


	''' <summary>
	''' Defaults to True, while IsResetOnSave below defaults to False.
	''' </summary>
	Private _IsCloseOnSave As Boolean = True 'Close the screen immediately upon saving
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


	Public Property SpawnParameters As SpawnParameters
		Get
			Return _SpawnParameters
		End Get
		Set(value As SpawnParameters)
			_SpawnParameters = value
		End Set
	End Property

End Class
end namespace
