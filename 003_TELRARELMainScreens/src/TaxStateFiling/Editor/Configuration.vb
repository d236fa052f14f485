' Coordinates the State Filing editor screen. Initialise creates its collaborators (fields, custom
' methods, data binder, business logic, controller and view), each only if it is still missing,
' and passes this configuration to each so they reach one another through its properties. The host
' then calls ShowScreen, which clears the cached SCREENDATA items, runs Refresh to load controls
' and apply permissions and state, and only then marks the screen initialised. Failures during
' setup or refresh go through SetAbortAndClose and are reported to MainForm as a critical screen
' error. Key presses go to the business logic, and focus moves use the dialog form's own tab
' order.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports TELRAREL.Common.Helpers

Namespace TaxStateFiling.Editor

	Public Class Configuration
		Inherits WinForms.Base.Configuration

#Region " Screens Variables "

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
		Private _SpawnParameters As SpawnParameters
		Private _CustomMethodResult As Common.Structures.ICustomMethodResult
		''' <summary>
		''' Save behaviour flags: closing after a save starts on, and resetting after a save starts
		''' off.
		''' </summary>
		Private _IsCloseOnSave As Boolean = True
		Private _IsResetOnSave As Boolean = False

#End Region

#Region " Screens Properties "

		Public Property SpawnParameters() As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(ByVal value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

		Friend Property CustomMethodResult() As Common.Structures.ICustomMethodResult
			Get
				Return _CustomMethodResult
			End Get
			Set(ByVal value As Common.Structures.ICustomMethodResult)
				_CustomMethodResult = value
			End Set
		End Property

		Friend Property IsCloseOnSave() As Boolean
			Get
				Return _IsCloseOnSave
			End Get
			Set(ByVal value As Boolean)
				_IsCloseOnSave = value
			End Set
		End Property

		Friend Property IsResetOnSave() As Boolean
			Get
				Return _IsResetOnSave
			End Get
			Set(ByVal value As Boolean)
				_IsResetOnSave = value
			End Set
		End Property

		''' <summary>
		''' The dialog form is typed as Object, so the members used on it here (ActiveControl,
		''' GetNextControl, SelectNextControl) are bound late and only checked at run time.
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

		Friend ReadOnly Property Fields() As Fields
			Get
				Return _fields
			End Get
		End Property

		''' <summary>
		''' True when the focused control on the dialog has the name "CancelButton".
		''' </summary>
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


#Region " Screen Initialisation "

		Public Overrides Sub Initialise(ByVal spawnParams As WinForms.Interfaces.ISpawnParameters)
			'
			' Initialise Screen Variables
			'
			Me.SpawnParameters = spawnParams
			' Clearing this flag makes the next Refresh take the first-time path, which resets and
			' reloads the controls and runs PostInitialise.
			IsInitialised = False
			ClearAbortAndClose()
			DialogWidth = 620
			DialogHeight = 255
			ScreenName = "TaxStateFiling.Editor"
			ScreenTitle = "State Filing"
			'
			'check access
			'
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If
			'
			Try
				'
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If

				If _customMethods Is Nothing Then
					_customMethods = New CustomMethods(Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				' The Controller constructor immediately reads Fields and BusinessLogic to attach
				' handlers, so both must already exist here; moving this block above them would
				' fail on Nothing.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					_view = New View(Me)
				End If

				' Custom initialisation runs only after every collaborator exists, because each
				' one reaches the others through this configuration.
				_customMethods.Initialise()

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As System.Exception
				SetAbortAndClose(ex)
			Finally
				' Reporting in Finally means a failure caught by either branch reaches MainForm
				' from one place.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			Dim Fields = Me.Fields
			Fields.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			Fields.TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			Fields.USStateIDComboBox.ControlPermissions.ApplyPermissionType()
			Fields.USStateIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			Fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
			Fields.MainDeleteButton.ControlPermissions.ApplyPermissionType()
		End Sub

		Public Overrides Sub ShowScreen()
			' Events stay suppressed only while the cache items are cleared. Refresh then runs
			' with IsInitialised still False, so it takes the full reload path.
			Settings.WFSV.IsSuppressEvents = True
			'
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
			SCREENDATA.USStateIDComboBox_CACHEITEM = Nothing
			'
			Settings.WFSV.IsSuppressEvents = False
			'
			Refresh()
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DataBinder.SetControlInitialValues()
			' This is set last. Marking the screen initialised before Refresh would skip the
			' control reset and PostInitialise.
			IsInitialised = True
		End Sub

#End Region

#Region " Screen Refresh and Business Logic Event Handlers "
		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded on the first pass, when the binder is dirty, or when
				' SCREENDATA is not valid. Otherwise the values already shown are kept.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()
				End If
				IsContentShowing = True

				' PostInitialise runs only on the first refresh. A validation message is shown and
				' the dialog closes. Any other message becomes a ScreenDataException, which the
				' Catch below turns into an abort.
				If Not IsInitialised Then
					CustomMethodResult = _customMethods.PostInitialise()

					If CustomMethodResult.HasMessage Then
						If CustomMethodResult.IsValidation Then
							WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
							ValidateAndClose()
							Exit Sub
						Else
							Throw New Common.Structures.ScreenDataException(CustomMethodResult)
						End If
					End If
				End If
				'
				_businessLogic.Main_RefreshControlPermissions()
				_businessLogic.RefreshState()
				'
				SelectInitialControl()
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As System.Exception
				SetAbortAndClose(ex)
			Finally
				' Aborts that come from a validation outcome are not reported as critical errors.
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub
#End Region

#Region " Get Screen View "

		Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function
#End Region

#Region " UI functions "

		Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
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
		''' Walks the tab order from currentControl and recurses past controls whose TabStop is off.
		''' currentIndex counts the steps, and Nothing is returned once it passes limit. For
		''' example, with limit 2, two non-tab-stop controls in a row give a third call with index 3
		''' and a result of Nothing.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			Else
				Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
				If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
					Return GetNextControl(nextControl, True, currentIndex, limit)
				Else
					Return nextControl
				End If
			End If
		End Function

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		''' <summary>
		''' Selecting forward from the form itself with wrap on lands on the first tab stop. A
		''' NonMaskedTextBox that gets focus then has its selection reset.
		''' </summary>
		Friend Sub SelectFirstControl()
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

#End Region

	End Class

End Namespace
