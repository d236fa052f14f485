' Coordinates the fragment editor dialog. Initialise checks the user's permission for the security
' group, then creates the Fields, DataBinder, BusinessLogic, Controller and View, and each of them
' is handed this object as shared state. ShowScreen clears the SCREENDATA cache entry and calls
' Refresh, which reloads the controls through the DataBinder when needed and then sets the
' subtitle and the initial focus. Exceptions in these steps are recorded with SetAbortAndClose and
' passed to MainForm.ScreenCriticalError. Key presses are forwarded to BusinessLogic.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Buttons
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace Fragment.Editor
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		' And then we need a reference for any property/method exposure as appropriate
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _SpawnParameters As SpawnParameters


#Region "Properties"

		Public Property SpawnParameters As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

		''' <summary>
		''' Screen has no declared type, so it is Object and calls through it, such as
		''' GetNextControl, are bound at run time.
		''' </summary>
		Friend ReadOnly Property Screen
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
				Return DirectCast(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' Matches the focused control by its name, not by reference to Fields.MainCancelButton.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

#End Region

#Region "Event Sinks"

		''' <summary>
		''' Only performed once at program startup, not every time the screen is shown
		''' </summary>
		Public Overrides Sub Initialise(parameters As ISpawnParameters)
			Me.SpawnParameters = parameters
			' Cleared so that the next Refresh treats the screen as new, and
			' DataBinder.RefreshControls reloads the fragment ID from SpawnParameters.
			IsInitialised = False
			ClearAbortAndClose()
			DialogWidth = 1220 ' sets requested Dialog width
			DialogHeight = 1012 ' sets requested Dialog height
			ScreenName = "Fragment.Editor"
			ScreenTitle = "CCH Export Code"
			' A denial returns before any helper object is created.
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("CCH Export Import Info", False) = PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "CCH Export Import Info"),
							 "You do not have permission to access to this screen",
							 "Initialise")
				Return
			End If

			Try
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If
				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If
				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If
				' Order matters here: Controller reads Fields and BusinessLogic to wire up the
				' cancel button, so both must exist first. Instances that already exist are kept
				' when Initialise runs again.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If
				If _view Is Nothing Then
					_view = New View(Me)
				End If
			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			Fields.FormattedFragmentTextTextBox.ControlPermissions.ApplyPermissionType()
		End Sub

		''' <summary>
		''' Called EVERY time ProcessSpawn command is run
		''' </summary>
		Public Overrides Sub ShowScreen()
			' With CacheItem cleared, SCREENDATA.IsValid returns False, so the Refresh below
			' reloads the controls on every show.
			Settings.WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			Settings.WFSV.IsSuppressEvents = False
			Refresh()
			DataBinder.SetControlInitialValues()
			' Set only after the first refresh, so that refresh still runs the uninitialised
			' branch of RefreshControls.
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()

			Try
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
					_dataBinder.RefreshControls()
				End If
				IsContentShowing = True

				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

				SelectInitialControl()
				If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If
			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Unlike Initialise, the critical-error report here also requires IsNotValidation.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

#End Region

		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			End If
		End Sub

		''' <summary>
		''' Walks the tab order recursively and skips controls whose TabStop is False. Each step
		''' adds one to currentIndex, so with the defaults at most 50 lookups run; if 50 controls in
		''' a row lack TabStop, the 51st call returns Nothing. Also returns Nothing when
		''' Screen.GetNextControl finds no further control.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			currentIndex = currentIndex + 1
			If currentIndex > limit Then
				Return Nothing
			End If

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				nextControl = GetNextControl(nextControl, isForward, currentIndex, limit)
			End If

			Return nextControl
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Unlike GetNextControl, this wraps around, looks inside nested containers and has no
			' step limit.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

	End Class
End Namespace
