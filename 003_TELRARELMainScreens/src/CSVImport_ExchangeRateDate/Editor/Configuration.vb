' Builds and runs the exchange-rate import screen. Initialise creates each of the screen's parts
' (fields, custom methods, data binder, business logic, controller and view) when it is missing,
' in that order, and passes this object to each one. ShowScreen clears the cached source list and
' then calls Refresh. Refresh reloads the controls, runs the post-initialise logic once, refreshes
' permissions and state, and sets focus. Any failure in Initialise or Refresh is recorded as
' abort-and-close and reported to the main form.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Namespace CSVImport_ExchangeRateDate.Editor
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

#Region "Properties"
		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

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

		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' The check is by control name, so this is True only when the focused control is named
		''' CancelButton.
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

		Public Sub New()

		End Sub

		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			' This is reset first so that the next Refresh treats the show as a first load and
			' runs the one-time steps.
			IsInitialised = False
			Me.ClearAbortAndClose()
			DialogWidth = 320
			DialogHeight = 313
			ScreenName = "CSVImport_ExchangeRateDate.Editor"
			ScreenTitle = "Import Daily Exchange Rates File"
			' The permission check runs before any part is built, so on denial the method returns
			' with no parts created.
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin") = Security.PermissionType.AccessDenied Then
				AccessDenied($"User has Access Denied permission for Admin Security Group", "You do not have permission to access to this screen")
				Return
			End If
			Try
				' Parts are created only when missing, so a repeated Initialise keeps them and
				' Controller does not attach its handlers twice. Controller comes after Fields and
				' BusinessLogic because its constructor reads both.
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
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If
				If _view Is Nothing Then
					_view = New View(Me)
				End If
				_customMethods.Initialise()

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				SetAbortAndClose(ex)

			Finally
				' This also runs after either catch, so any abort recorded above is reported to
				' the main form.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.ExchangeRateSourceIDComboBox.ControlPermissions.ApplyPermissionType()
				.ExchangeRateSourceIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			Settings.WFSV.IsSuppressEvents = True
			SCREENDATA.ExchangeRateSourceIDComboBox_CACHEITEM = Nothing 				' Force Requery
			Settings.WFSV.IsSuppressEvents = False
			Refresh()
			' Pressing Enter clicks the save button, which this screen captions Select File.
			DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
			Fields.MainSaveButton.Caption = "Select File"
			Fields.MainCancelButton.Caption = "Close"
			_dataBinder.SetControlInitialValues()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' On first show IsInitialised is False, so the controls reload. On a later Refresh
				' they reload only when IsDirty is True.
				If Not IsInitialised OrElse _dataBinder.IsDirty Then
					_dataBinder.RefreshControls()
				End If
				IsContentShowing = True
				' IsInitialised becomes True only at the end of ShowScreen, so this runs once per
				' show after Initialise.
				If Not IsInitialised Then
					_businessLogic.PostInitialise_Action()
				End If
				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Screen)
				_businessLogic.RefreshState()
				SelectInitialControl()
				If common.Helpers.RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If
			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Unlike Initialise, an abort here is reported only when IsNotValidation is also
				' True.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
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

		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) _
				As Control

			' currentIndex counts the calls. With the default limit of 50, the 51st call returns
			' Nothing. Each recursive step moves forward whatever isForward was.
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			End If
			Dim ctlNext As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If ctlNext IsNot Nothing AndAlso ctlNext.TabStop = False Then
				Return GetNextControl(currentControl:=ctlNext, isForward:=True, currentIndex:=currentIndex, limit:=limit)
			Else
				Return ctlNext
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself with wrap on selects its first tab-stop control. A
			' NonMaskedTextBox then has its selection reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub
	End Class
End Namespace
