' Drives the US bank interest editor dialog. Initialise checks the user's permission, builds the
' screen's collaborators once and runs the custom start-up code; ShowScreen then clears cached
' selections, calls Refresh, sets the default button and records initial control values. Refresh
' reloads controls when needed, runs PostInitialise only on the first pass, then updates
' permissions, state and focus. All collaborators receive this Configuration and reach each other
' through its Friend properties, so Initialise must run before ShowScreen. The State structure
' carries a fixed set of boolean flags.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxInterest_US.Editor

#Region "Enums Structures Classes"
	''' <summary>
	''' Immutable set of flags; values can only be supplied through the constructor.
	''' </summary>
	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property Form1099YNAnswerID_IsNotNo_VersionGreaterEqualTo4 As Boolean
		Public ReadOnly Property HasProformaData As Boolean
		Public ReadOnly Property InclSpouse_IsNo As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property VersionNoEquals1 As Boolean

		Public Sub New(ByVal Add As Boolean,
					   ByVal Edit As Boolean,
					   ByVal Form1099YNAnswerID_IsNotNo_VersionGreaterEqualTo4 As Boolean,
					   ByVal HasProformaData As Boolean,
					   ByVal InclSpouse_IsNo As Boolean,
					   ByVal TaxReturnStatusID_IsFinal As Boolean,
					   ByVal VersionNoEquals1 As Boolean)
			' Calls the default constructor so every backing field starts at False before the
			' assignments below.
			Me.New()
			Me.Add = Add
			Me.Edit = Edit
			Me.Form1099YNAnswerID_IsNotNo_VersionGreaterEqualTo4 = Form1099YNAnswerID_IsNotNo_VersionGreaterEqualTo4
			Me.HasProformaData = HasProformaData
			Me.InclSpouse_IsNo = InclSpouse_IsNo
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			Me.VersionNoEquals1 = VersionNoEquals1
		End Sub

	End Structure
#End Region

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"
		''' <summary>
		''' Each collaborator is created at most once; a repeated Initialise call reuses the
		''' existing instances.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
#End Region

#Region "Properties"
		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As ICustomMethodResult
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

#Region "Friend"
		''' <summary>
		''' Typed as Object, so calls such as Screen.ActiveControl are resolved late-bound at run
		''' time against the dialog form.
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
				' The base class holds the fields as its own type; this cast exposes this screen's
				' typed controls.
				Return CType(_fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property
#End Region
#End Region

		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			' Clearing the flag makes the next Refresh treat the screen as fresh, forcing a
			' control reload and running PostInitialise.
			IsInitialised = False

			ClearAbortAndClose()
			DialogWidth = 420
			DialogHeight = 400
			ScreenName = "TaxInterest_US.Editor"
			ScreenTitle = "US Bank Interest"

			' Access Denied on the group stops the screen before any collaborator is built.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", NameOf(Initialise))
			Else
				Try
					' Order matters: Controller's constructor reads Fields and BusinessLogic to
					' attach handlers, so both must exist before it is created.
					If _fields Is Nothing Then _fields = New Fields(Me)
					If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
					If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
					If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
					If _controller Is Nothing Then _controller = New Controller(Me)
					If _view Is Nothing Then _view = New View(Me)

					_customMethods.Initialise()
				Catch e As ScreenDataException
					SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxInterest_US\TaxInterest_US.Editor\Configuration.vb", NameOf(Initialise))
				Catch ex As Exception
					SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxInterest_US\TaxInterest_US.Editor\Configuration.vb", NameOf(Initialise))
				Finally
					' A flag set by either Catch is reported here; ClearAbortAndClose at the start
					' keeps an earlier abort from leaking into this run.
					If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
				End Try
			End If
		End Sub

		''' <summary>
		''' Applies each listed control's own permission settings; a control missing from this list
		''' keeps its default state.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.BankAccountNoTextBox.ControlPermissions.ApplyPermissionType()
				.BankAccountNoTextBox_Label.ControlPermissions.ApplyPermissionType()
				.BankNameTextBox.ControlPermissions.ApplyPermissionType()
				.BankNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.Form1099YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.Form1099YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.InterestAmtTextBox.ControlPermissions.ApplyPermissionType()
				.InterestAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
				.PriorYearInterestAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
				.PriorYearInterestAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
				.TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
				.TaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
				.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' The cached combo selections are cleared while event processing is suppressed, and
			' suppression is lifted immediately after.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.Form1099YNAnswerIDComboBox_CACHEITEM = Nothing
			SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
			WFSV.IsSuppressEvents = False

			' Runs while IsInitialised is still False, so this first Refresh reloads controls and
			' runs PostInitialise before the flag is set below.
			Refresh()
			CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
			_dataBinder.SetControlInitialValues()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded on the first pass, when the binder reports unsaved
				' changes, or when the screen data is invalid; otherwise the current values stay.
				If Not IsInitialised OrElse
			   _dataBinder.IsDirty OrElse
			   Not SCREENDATA.IsValid() Then
					_dataBinder.RefreshControls()
				End If
				IsContentShowing = True

				If Not IsInitialised Then
					CustomMethodResult = _customMethods.PostInitialise()
					' A validation message is shown and the dialog closes, skipping the permission
					' and state refresh; any other message is thrown and ends in SetAbortAndClose
					' below.
					If CustomMethodResult.HasMessage Then
						If CustomMethodResult.IsValidation Then
							MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
							ValidateAndClose()
							Exit Sub
						Else
							Throw New ScreenDataException(CustomMethodResult)
						End If
					End If
				End If

				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initial, Nothing)
				_businessLogic.RefreshState()

				SelectInitialControl()
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			Catch e As ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxInterest_US\TaxInterest_US.Editor\Configuration.vb", NameOf(Refresh))
			Catch ex As Exception
				SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxInterest_US\TaxInterest_US.Editor\Configuration.vb", NameOf(Refresh))
			Finally
				' Aborts caused by validation do not raise a critical error; only other failures
				' do.
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Falls back to the first tab-stop control when no initial control is set.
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
		''' Walks forward or backward, recursively skipping controls without TabStop, counting each
		''' step. Example: if the next three controls are not tab stops, the fourth is returned with
		''' currentIndex at 4. After more than limit steps it returns Nothing, as it does when there
		''' is no next control.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then Return Nothing

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
			Else
				Return nextControl
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Control, forward As Boolean)
			' Tab-stop only, searching nested containers and wrapping from the last control back
			' to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=forward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab-stop control; a plain text box
			' then has its selection reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
				CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
			End If
		End Sub

	End Class

End Namespace
