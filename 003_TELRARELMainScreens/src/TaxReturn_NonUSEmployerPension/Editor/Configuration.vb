#Region " Option Statements "

Option Explicit On
Option Infer Off

#End Region

#Region " Imports "

Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Base
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels


#End Region


#Region " TaxReturn_NonUSEmployerPension.Editor "


Namespace TaxReturn_NonUSEmployerPension.Editor


	''' <summary>
	''' Holds the parts of this editor screen and drives its life cycle: Initialise builds the
	''' parts, ShowScreen clears cached data and loads it, and Refresh reloads and re-evaluates it.
	''' </summary>
	Public Class Configuration
			Inherits RalnoRo.WinForms.Base.Configuration

		#Region " View, Databinder, BusinessLogic, Controller "

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		#End Region

		#Region " SpawnParameters "
		Private _SpawnParameters As SpawnParameters
		Public Property SpawnParameters() As SpawnParameters
			Get
				Return Me._SpawnParameters
			End Get
			Set(ByVal value As SpawnParameters)
				Me._SpawnParameters = value
			End Set
		End Property
		#End Region

		#Region " IsCloseOnSave "

		Private _IsCloseOnSave As Boolean = True
		Friend Property IsCloseOnSave As Boolean
			Get
				Return Me._IsCloseOnSave
			End Get
			Set(ByVal value As Boolean)
				Me._IsCloseOnSave = value
			End Set
		End Property

		#End Region

		#Region " IsResetOnSave "

		Private _IsResetOnSave As Boolean = False
		Friend Property IsResetOnSave As Boolean
			Get
				Return Me._IsResetOnSave
			End Get
			Set(ByVal value As Boolean)
				Me._IsResetOnSave = value
			End Set
		End Property

		#End Region

		#Region " Screen "

		Friend ReadOnly Property Screen As Object
			Get
				Return Me.DialogForm
			End Get
		End Property

		#End Region

		#Region " BusinessLogic "

		Friend ReadOnly Property BusinessLogic As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

		#End Region

		#Region " DataBinder "

		Friend ReadOnly Property DataBinder As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

		#End Region

		#Region " Fields "

		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return _fields
			End Get
		End Property

		#End Region

		#Region " IsCancelButtonActive "

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Me.Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		#End Region

		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			' This cast runs before the Try block, so spawn parameters of another type raise an
			' exception to the caller instead of going through SetAbortAndClose.
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

			' Both flags are reset so that a repeated Initialise starts clean and the Finally
			' block below reflects only this run.
			Me.IsInitialised = False
			Me.ClearAbortAndClose

			Me.DialogWidth = 620
			Me.DialogHeight = 400
			Me.ScreenName = "TaxReturn_NonUSEmployerPension.Editor"
			Me.ScreenTitle = "Non-US Employer Pension"

			' The check runs before any part is built, so a denied user never loads data.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
				Return
			End If

			' --- Ensure the fields has been set up --- '
			Try
				' Parts already present are kept, so a second Initialise does not run the
				' Controller constructor again and add every event handler twice.
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If
				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				' Controller must come after Fields and BusinessLogic because its constructor
				' attaches handlers from one to the other.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					_view = New View(Me)
				End If
			Catch ex As ScreenDataException
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ex)
			Finally
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub


		''' <summary>
		''' This method is used to enable or disable the controls based on the user's system permissions.
		''' </summary>
		''' <remarks>This is additional to any runtime control based on its input.</remarks>
		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.ApplyPermissionType
				.NonUSEmployerPensionContributionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType
				.NonUSEmployerPensionNotesTextBox.ControlPermissions.ApplyPermissionType
				.NonUSEmployerPensionNotesTextBox_Label.ControlPermissions.ApplyPermissionType
				.NonUSEmployerPensionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
				.NonUSEmployerPensionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
				.MainSaveButton.ControlPermissions.ApplyPermissionType
			End With
		End Sub


		''' <summary>
		''' This method is used to reinitialise the screen designer generated controls and sets their initial values.
		''' </summary>
		''' <remarks>It is used to add any screen specific code that is required before the screen can be used.</remarks>
		Public Overrides Sub ShowScreen()

			' Events stay suppressed while the cached data is cleared.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing
			SCREENDATA.NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM = Nothing
			SCREENDATA.NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM = Nothing

			WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so Refresh always reloads and RefreshControls
			' takes the TaxReturnID from the spawn parameters.
			Refresh

			' Pressing Enter in the dialog clicks the save button.
			Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
			Me.DataBinder.SetControlInitialValues

			Me.IsInitialised = True
		End Sub


		''' <summary>
		''' This method is used to evaluate the current state of the screen and update the screen controls via the initialiser and / or refresh.
		''' </summary>
		''' <remarks>It is called after the screen has been opened and after data operations have been performed.</remarks>
		Public Overrides Sub Refresh
			Try
				' Controls are reloaded only on first show, after unsaved edits, or when the
				' screen data is not valid. Otherwise the values already on screen are kept.
				If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls
				End If

				Me.IsContentShowing = True

				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Screen, Nothing)

				_businessLogic.RefreshState
				Me.SelectInitialControl

				If RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems
				End If

			Catch caEx As ScreenDataException
				Me.SetAbortAndClose(caEx, caEx.Message, caEx.ParameterText, caEx.UserErrorMessage)

			Catch ex As Exception
				Me.SetAbortAndClose(ex)

			Finally
				If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub


		''' <summary>
		''' This method is used to present the main content of the screen.
		''' </summary>
		''' <remarks>Referenced by the main screen.</remarks>
		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function


		''' <summary>
		''' This method is used to process key clicks on the screen.
		''' </summary>
		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub


		''' <summary>
		''' This method ensures that the required control on the screen has the focus.
		''' </summary>
		''' <remarks>If the required control does not exist then call the 'SelectFirstControl' method instead.</remarks>
		Public Overrides Sub SelectInitialControl
			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				Me.SelectFirstControl()
			End If
		End Sub


		''' <summary>
		''' This method is used to get the next control on the screen along the tab order, discounting personal settings.
		''' </summary>
		''' <param name="currentControl">The current control.</param>
		''' <param name="isForward">Whether moving forwards or backwards through the tab order.</param>
		''' <remarks>Will iterate through the tab order skipping any that have the tab stop property set to false.</remarks>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			' This counts the controls already skipped. After 50 controls without a tab stop the
			' search gives up and returns Nothing.
			currentIndex += 1

			If currentIndex > limit
				' Stop potential infinite loop in Me.Screen.GetNextControl
				Return Nothing

			End If

			Dim ctl As Control = Me.Screen.GetNextControl(currentControl, isForward)

			If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
				Return GetNextControl(ctl, True, currentIndex, limit) 'skip the control (iterate, loop back again and check next control)
			End If

			Return ctl
		End Function


		''' <summary>
		''' This method selects the next control on the screen along the tab order, discounting personal settings.
		''' </summary>
		''' <param name="currentControl">The current control.</param>
		''' <param name="isForward">Whether moving forwards or backwards through the tab order.</param>
		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' The arguments select only tab stops, search nested controls and wrap from the last
			' control to the first.
			Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub


		''' <summary>
		''' This method selects the first navigatable control within the tab orders.
		''' </summary>
		''' <remarks>Should only be called if the initial control doesn't exist.</remarks>
		Friend Sub SelectFirstControl

			' Starting from the screen itself selects its first tab stop.
			Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)

			If TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox Then
				CType(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection
			End If
		End Sub


	End Class


End Namespace


#End Region
