' Builds and runs the terms-consent editor dialog and holds the objects that share its state.
' Initialise checks the user's permission, then creates Fields, DataBinder, BusinessLogic,
' Controller and View once each. ShowScreen clears cached screen data and calls Refresh, then
' records initial values and marks the screen initialised. Refresh reloads controls when needed
' and reapplies modal permissions and then state permissions through BusinessLogic. Focus helpers
' move through the dialog's tab-stop controls.
Option Explicit On
Option Infer Off
Option Strict Off

Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_TermsConsent.Editor

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private Variables"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _SpawnParameters As SpawnParameters 'Parameters Used To Spawn The Screen
		Private _IsCloseOnSave As Boolean
		Private _IsResetOnSave As Boolean

#End Region

#Region "Constructor"

		''' <summary>
		''' Defaults: a successful save closes the dialog instead of refreshing it.
		''' </summary>
		Public Sub New()
			IsCloseOnSave = True
			IsResetOnSave = False
		End Sub

#End Region

#Region "Properties"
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

		''' <summary>
		''' Typed as Object, so calls such as ActiveControl and SelectNextControl on it are
		''' late-bound under Option Strict Off.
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
				Return DirectCast(_fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' Compares by control name, so it is True only for a control named exactly
				' "CancelButton".
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

#End Region

#Region "Initialisation"

		''' <summary>
		''' Returns early without building any parts when the user has no permission for the "TDO
		''' Submissions" group.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

			Me.IsInitialised = False

			'Reset AbortAndClose
			Me.ClearAbortAndClose()

			Me.DialogWidth = 320
			Me.DialogHeight = 226
			Me.ScreenName = "TaxReturn_TermsConsent.Editor"
			Me.ScreenTitle = "Terms of Business & Privacy"

			'Check FormPermissions
			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.None Then
				Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
				Exit Sub
			End If

			' Creation order matters: Controller's constructor attaches handlers from Fields to
			' BusinessLogic, so both must exist before it. Each part is built only on the first
			' call.
			Try

				'See If Run For The First Time
				If (_fields Is Nothing) Then _fields = New Fields(Me)

				If (_dataBinder Is Nothing) Then
					_dataBinder = New DataBinder(Me)
				End If

				If (_businessLogic Is Nothing) Then
					_businessLogic = New BusinessLogic(Me)
				End If

				If (_controller Is Nothing) Then
					_controller = New Controller(Me)
				End If

				If (_view Is Nothing) Then
					_view = New View(Me)
				End If

			Catch ex As ScreenDataException
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ex)
			Finally
				If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
			End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.TermsConsentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.TermsConsentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

#Region "Mechanism"

		''' <summary>
		''' Events are suppressed while the cache items are cleared, so clearing them fires no
		''' handlers. IsInitialised is still False during Refresh, so the controls are always
		''' repopulated on the first show.
		''' </summary>
		Public Overrides Sub ShowScreen()

			'Reset The CacheItem
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.TermsConsentYNAnswerIDComboBox_CACHEITEM = Nothing
			WFSV.IsSuppressEvents = False

			Refresh()

			'Set The Save Button As The Accept Button
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

			'Set Any Unset Values As Initial Values... Should Be The Last Action Before Notification
			DataBinder.SetControlInitialValues()

			'Set State
			IsInitialised = True
		End Sub

		''' <summary>
		''' Reloads the controls only when the screen is not yet initialised, has unsaved changes,
		''' or SCREENDATA is invalid. Otherwise it only reapplies the permissions and the focus.
		''' </summary>
		Public Overrides Sub Refresh()
			Try
				'Populate Screen With Latest Data
				If (Not (IsInitialised) OrElse
					_dataBinder.IsDirty OrElse
					Not (SCREENDATA.IsValid)) Then
					_dataBinder.RefreshControls()
				End If

				'Set That Content Is Showing
				Me.IsContentShowing = True

				'Refresh Up
				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ProcessRefresh)

				'Apply To Home Screen
				_businessLogic.RefreshState()

				'Select The Initial Control
				Me.SelectInitialControl()

				If (RENNONOR.IsRefreshMenuCount) Then
					MainForm.RefreshMenuItems()
				End If
			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Reports a critical error only when IsNotValidation is also true.
				If (IsAbortAndClose AndAlso IsNotValidation) Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			If (InitialControl IsNot Nothing) Then
				InitialControl.Focus()
				InitialControl.[Select]()
			Else
				SelectFirstControl()
			End If
		End Sub

		''' <summary>
		''' Skips controls without TabStop by recursion, counting steps. With the defaults, the
		''' first call counts 1 and the result is Nothing once the count passes 50, which prevents
		''' endless recursion.
		''' </summary>
		Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
			'Return Next Control Recursive To Prevent Any Infinitie Loops
			currentIndex += 1

			If (currentIndex > limit) Then Return Nothing

			Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If (nextControl IsNot Nothing) AndAlso Not (nextControl.TabStop) Then
				Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
			Else
				Return nextControl
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
			' Wraps at either end and looks into nested containers, visiting tab stops only.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab-stop control.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				' A plain text box that gets initial focus has its selection reset.
				DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If

		End Sub

#End Region

#End Region

	End Class

End Namespace
