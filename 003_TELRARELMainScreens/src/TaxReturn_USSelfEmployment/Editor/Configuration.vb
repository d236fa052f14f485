Namespace TaxReturn_USSelfEmployment.Editor
	''' <summary>
	''' Screen configuration for the US self-employment editor. It owns the screen's collaborators,
	''' which Initialise creates once and reuses on later calls.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Initialisation"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
		Private _SpawnParameters As SpawnParameters
		Private _CustomMethodResult As Common.Structures.ICustomMethodResult
		Private _IsCloseOnSave As Boolean = False
		Private _IsResetOnSave As Boolean = False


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

		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
			Get
				Return _CustomMethodResult
			End Get
			Set(value As Common.Structures.ICustomMethodResult)
				_CustomMethodResult = value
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

		Friend ReadOnly Property [Fields] As Fields
			Get
				Return _fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' Compares the focused control's Name to the literal "CancelButton", so renaming
				' the control changes the result. If nothing has focus, ActiveControl is Nothing
				' and reading Name throws.
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

#Region "General Methods and Functions"

		''' <summary>
		''' Initialises this instance.
		''' </summary>
		''' <param name="spawnParameters">The <see cref="RalnoRo.WinForms.Interfaces.ISpawnParameters"/> spawn parameters if set.</param>
		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			' Stored before the permission check, so the parameters are kept even when access is
			' denied.
			Me.SpawnParameters = spawnParameters

			' Clears the initialised flag and any earlier abort state, so a repeated Initialise
			' starts from a clean state.
			IsInitialised = False
			ClearAbortAndClose()

			DialogWidth = 1020
			DialogHeight = 531

			ScreenName = "TaxReturn_USSelfEmployment.Editor"
			ScreenTitle = "US Self-Employment Income"

			' An Access_Denied user exits here before any collaborator is created, so Fields,
			' BusinessLogic and the rest stay Nothing.
			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.Access_Denied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If

			Try
				' Order matters: each constructor receives this configuration, and Controller
				' needs Fields and BusinessLogic to exist to wire its handlers. The Nothing guards
				' keep existing instances, so handlers are not subscribed twice.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New Editor.CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				_customMethods.Initialise()


			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, CurrentMethod:="Initialise")
			Catch ex As System.Exception
				SetAbortAndClose(ex, CurrentMethod:="Initialise")
			Finally
				' Any failure caught above ends in a critical-error report for this screen.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub


		''' <summary>
		''' Applies the initial permissions as defined by the screens role permissions document.
		''' Control level permissions that are inherited from their parent control should not be set.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()

			With Fields
				.USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.USSelfEmploymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.Main_AddTaxSelfEmployment_USButton.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With

		End Sub

		''' <summary>
		''' Shows the screen.
		''' </summary>
		Public Overrides Sub ShowScreen()

			' Events are suppressed while the caches and grid are reset, so handlers such as
			' SelectedValueChanged do not react to the cleared state.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

			' Dropping the cached items makes the next Refresh reload the data.
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.USSelfEmploymentYNAnswerIDComboBox_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing

			Fields.Grid.Clear()

			' Events are restored before Refresh, so the refresh's own changes raise events
			' normally.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			Refresh()

			' Pressing Enter on the form triggers Save.
			DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl

			DataBinder.SetControlInitialValues()

			' IsInitialised becomes True only here, so the Refresh above still sees the screen as
			' uninitialised and loads its content.
			IsCloseOnSave = False
			IsInitialised = True

		End Sub


		''' <summary>
		''' Refreshes this instance.
		''' </summary>
		Public Overrides Sub Refresh()
			Try
				'Load the content if not already loaded
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
				IsContentShowing = True

				If IsContentShowing Then
					_businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
				End If

				' Stop if loading aborted, before permissions, state and focus are applied.
				If IsAbortAndClose Then
					Exit Sub
				End If

				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing_Screen, Nothing)
				_businessLogic.RefreshState()
				SelectInitialControl()

				If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, CurrentMethod:="Refresh")
			Catch ex As System.Exception
				SetAbortAndClose(ex, CurrentMethod:="Refresh")
			Finally
				' The critical-error report is skipped during validation.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If

			End Try
		End Sub

		''' <summary>
		''' Returns the screens View.
		''' </summary>
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

#End Region

#Region "Screen Events"
		''' <summary>
		''' Key down handler
		''' </summary>
		''' <param name="key">The <see cref="KeyEventArgs"/>.</param>
		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub


		'''<summary>
		'''Selects the initial control which should have the focus when the screen is opened.
		'''</summary>
		Public Overrides Sub SelectInitialControl()

			'override the below base code if selecting the default tab
			If Not InitialControl Is Nothing Then
				' Focus is followed by Select so the control is both focused and active in its
				' container.
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If

		End Sub

		''' <summary>
		''' Gets the next control given the current control in the specified direction
		''' </summary>
		''' <param name="currentControl">The starting control i.e. Current control</param>
		''' <param name="isForward">if set to <c>true</c> search forward, else search backwards.</param>
		''' <param name="currentIndex">The current index.</param>
		''' <param name="limit">The maximum depth to look.</param>
		''' <returns>Control.</returns>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			' With the default limit of 50, at most 50 steps are taken. Nothing is returned after
			' that, which ends the search when no reachable control is a tab stop.
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			End If

			Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			' Controls with TabStop False are skipped by recursing from them.
			If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
				Return GetNextControl(ctl, isForward, currentIndex, limit)
			End If

			Return ctl
		End Function

		''' <summary>
		''' Selects the next control.
		''' </summary>
		''' <param name="currentControl">The current control to start from i.e. control with the focus</param>
		''' <param name="isForward">if set to <c>true</c> search forward, otherwise search backwards.</param>
		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' wrap:=True makes moving past the last tab stop continue at the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		''' <summary>
		''' Selects the first control.  Is called when no controls have controls "Preferred" Tab property set and "Use as Default" is False.
		''' </summary>
		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab stop.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			' Only NonMaskedTextBox gets its selection reset after being focused.
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

#End Region

	End Class
End Namespace
