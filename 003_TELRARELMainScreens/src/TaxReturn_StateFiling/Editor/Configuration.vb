' Sets up and drives the state filings dialog screen. Initialise records the spawn parameters,
' sizes and names the dialog, checks the "TDO Submissions" permission, and builds the
' collaborators once: fields, custom methods, data binder, business logic, controller and view,
' each handed this configuration. ShowScreen clears cached data and the grid while events are
' suppressed, then calls Refresh, sets the accept button and initial values, and marks the screen
' initialised. Refresh rebinds controls only when needed, then refreshes the grid, permissions,
' state and focus. Exceptions in Initialise and Refresh go through SetAbortAndClose, and then
' MainForm.ScreenCriticalError is raised.
#Region " Imports "

Imports TELRAREL.Common
Imports TELRAREL.Common.Enums
Imports TELRAREL.Main
Imports RalnoRo.WinForms
Imports TELRAREL.Common.Helpers

#End Region

Namespace TaxReturn_StateFiling.Editor
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Level Declarations "

		''' <summary>
		''' Collaborators are created in Initialise behind Is Nothing guards, so calling Initialise
		''' again reuses the same instances.
		''' </summary>
		Dim _view As View
		Dim _dataBinder As DataBinder
		Dim _businessLogic As BusinessLogic
		Dim _controller As Controller
		Dim _customMethods As CustomMethods

		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

		''' <summary>
		''' ShowScreen sets IsCloseOnSave back to False each time the screen is shown.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = False
		Friend Property IsResetOnSave As Boolean = False

#End Region

#Region " Object Properties "

		''' <summary>
		''' Screen returns DialogForm as Object, so calls made through it, such as ActiveControl and
		''' GetNextControl, are late-bound.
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
				Return _fields
			End Get
		End Property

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

#Region " Public Methods "

		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			' The spawn parameters are stored before the permission check, so they are kept even
			' when access is denied.
			Me.SpawnParameters = spawnParameters

			' Clearing IsInitialised makes the next Refresh take its RefreshControls branch;
			' ShowScreen sets it back to True.
			Me.IsInitialised = False
			Me.ClearAbortAndClose()

			Me.DialogWidth = 420
			Me.DialogHeight = 525

			Me.ScreenName = "TaxReturn_StateFiling.Editor"
			Me.ScreenTitle = "State Filings"

			' The check runs before any collaborator is built, and it sits outside the Try, so a
			' denied user gets no objects and no critical-error report.
			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If

			Try

				' Fields and BusinessLogic must exist before Controller, because the Controller
				' constructor wires Fields events to BusinessLogic handlers.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				' CustomMethods.Initialise runs only after every collaborator exists.
				_customMethods.Initialise()

			Catch ex As Common.Structures.ScreenDataException
				' A ScreenDataException passes its parameter text and user message on; any other
				' exception uses the plain overload.
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ex)
			Finally
				' The abort flag was cleared at the start, so it is set here only when this Try
				' failed.
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()

			With Fields

				.StateFilingYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.StateFilingYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.Main_AddTaxStateFilingButton.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		Public Overrides Sub ShowScreen()

			' Suppression keeps the handlers wired in Controller from running while the cached
			' items and the grid are cleared.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True  'Suppress Events, show controls and then reset suppress events

			SCREENDATA.CacheItem = Nothing
			SCREENDATA.StateFilingYNAnswerIDComboBox_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()

			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' Straight after Initialise, IsInitialised is still False, so this Refresh always
			' rebinds the controls.
			Me.Refresh()

			' Enter on the dialog now triggers the save button.
			Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

			_dataBinder.SetControlInitialValues()

			Me.IsCloseOnSave = False

			' This is set last, so later Refresh calls rebind only when the binder is dirty or
			' SCREENDATA is not valid.
			Me.IsInitialised = True

		End Sub

		Public Overrides Sub Refresh()

			Try

				' For example, if the screen is initialised, not dirty and valid, the rebind is
				' skipped; if any one of these fails, the controls are rebound.
				If Not (Me.IsInitialised) OrElse _dataBinder.IsDirty OrElse Not (SCREENDATA.IsValid) Then
					_dataBinder.RefreshControls()
				End If

				Me.IsContentShowing = True

				If Me.IsContentShowing Then
					_businessLogic.RefreshGrids_MainTab()
				End If

				' This stops before the permission and state work if the grid refresh set the
				' abort flag.
				If Me.IsAbortAndClose Then Exit Sub

				_businessLogic.Main_RefreshControlPermissions()

				_businessLogic.RefreshState()
				Me.SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch ex As Common.Structures.ScreenDataException
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ex)
			Finally
				' A critical error is reported only when IsNotValidation is also true.
				If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()

			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				Me.SelectFirstControl()
			End If

		End Sub

		''' <summary>
		''' Skips controls with TabStop off by recursing from each one; currentIndex counts depth.
		''' With limit 2: call 1 sets index 1 and finds A without a tab stop; call 2 sets index 2
		''' and finds B without a tab stop; call 3 sets index 3, which is over 2, so it returns
		''' Nothing.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

			currentIndex += 1

			If currentIndex > limit Then Return Nothing

			Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
				nextControl = GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
			End If

			Return nextControl

		End Function

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' With wrap on, the selection moves from the last tab stop back to the first instead
			' of stopping.
			Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()

			' Starting from the form itself selects the first tab-stop control in tab order,
			' including nested ones.
			Call Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			' When focus lands on a NonMaskedTextBox, its selection is reset.
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If

		End Sub

#End Region

	End Class
End Namespace
