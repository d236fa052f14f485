' Sets up and refreshes the non-US self-employment vehicle screen as a fixed-size dialog.
' Initialise checks the user's security group permission, then creates Fields, DataBinder,
' BusinessLogic, Controller and View when they are missing, each receiving this object so that
' they share its flags and caches. ShowScreen empties cached screen, filter and grid data, and
' then calls Refresh. Refresh reloads controls, tab filters, the grid and button state in that
' order. Failures in these paths set the abort-and-close flag and are reported as a critical
' screen error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSSelfEmploymentVehicle.Editor
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		''' <summary>
		''' Set only by Refresh around the filter rebuild. While it is True, BusinessLogic skips
		''' grid and state refreshes, so filter controls changing during the rebuild do not reload
		''' the grid.
		''' </summary>
		Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
		Public Property MainTab_IsInitialised As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		Friend Property IsCloseOnSave As Boolean = False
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
				Return _fields
			End Get
		End Property

		''' <summary>
		''' Compares by control name, so this is True only when the focused control is named exactly
		''' CancelButton.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		''' <summary>
		''' Flags and abort state are reset on every call, but collaborators are created only when
		''' missing, so reinitialising reuses them. When the group permission is Disabled,
		''' AccessDenied is called instead and no collaborator is created.
		''' </summary>
		Public Overrides Sub Initialise(ByVal parameters As ISpawnParameters)
			Me.SpawnParameters = parameters
			IsInitialised = False
			MainTab_IsInitialised = False
			ClearAbortAndClose()
			DialogWidth = 620
			DialogHeight = 540
			ScreenName = "TaxReturn_NonUSSelfEmploymentVehicle.Editor"
			ScreenTitle = "Non-US Self-Employment Vehicles"

			If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.Disabled Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
			Else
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

					If _controller Is Nothing Then
						_controller = New Controller(Me)
					End If

					If _view Is Nothing Then
						_view = New View(Me)
					End If
				Catch dex As Structures.ScreenDataException
					SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
				Catch ex As Exception
					SetAbortAndClose(ex)
				Finally
					If IsAbortAndClose Then
						My.Forms.MainForm.ScreenCriticalError(Me)
					End If
				End Try
			End If
		End Sub

		''' <summary>
		''' Only the add button and the filter combo are applied here. The grid and edit button
		''' permissions are applied later by the BusinessLogic state refreshes.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.Main_AddTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.ApplyPermissionType()
				.Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Clearing the filter combo while events are suppressed keeps its change handler from
		''' refreshing the grid against half-cleared caches. Refresh then reloads everything from
		''' empty caches, and IsInitialised is set last so that Refresh treats this as a first load.
		''' </summary>
		Public Overrides Sub ShowScreen()
			'CW-2160: disable event handlers
			WFSV.IsSuppressEvents = True

			Screens.TaxReturn_NonUSSelfEmploymentVehicle.Editor.SCREENDATA.CacheItem = Nothing
			Screens.TaxReturn_NonUSSelfEmploymentVehicle.Editor.TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM = Nothing
			Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue = Nothing
			Screens.TaxReturn_NonUSSelfEmploymentVehicle.Editor.Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()

			'CW-2160: reset the event handlers set at the top of the routine
			WFSV.IsSuppressEvents = False

			Refresh()

			Me.DataBinder.SetControlInitialValues()

			IsCloseOnSave = False
			IsInitialised = True
		End Sub

		''' <summary>
		''' Controls reload on the first load, when the binder is dirty or when screen data is no
		''' longer valid. Filters then reload under the in-progress flag, followed by the grid. If
		''' the grid refresh aborted, the method stops before marking the main tab initialised and
		''' refreshing button state. The critical error is shown only when IsNotValidation also
		''' holds.
		''' </summary>
		Public Overrides Sub Refresh()
			Try
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not Screens.TaxReturn_NonUSSelfEmploymentVehicle.Editor.SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True

				IsScreenTabFilterRefreshInProgress = True
				If Not MainTab_IsInitialised OrElse Not Screens.TaxReturn_NonUSSelfEmploymentVehicle.Editor.TAB_MAIN_FILTER_DATA.IsValid(Fields) Then
					_dataBinder.RefreshTabFilters_MainTab()
				End If
				IsScreenTabFilterRefreshInProgress = False


				If IsContentShowing Then
					_businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
				End If
				If IsAbortAndClose Then
					Exit Sub
				End If


				MainTab_IsInitialised = True
				_businessLogic.RefreshState()

				SelectInitialControl()
				If Common.Helpers.RENNONOR.IsRefreshMenuCount Then
					My.Forms.MainForm.RefreshMenuItems()
				End If

			Catch dex As Structures.ScreenDataException
				SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				If IsAbortAndClose AndAlso IsNotValidation Then
					My.Forms.MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			End If
		End Sub

		''' <summary>
		''' Walks the form's tab order and recurses past controls whose TabStop is False.
		''' currentIndex counts steps: the first call raises it to 1, and with the default limit of
		''' 50 the 51st nested call returns Nothing, which ends the search when no tab-stop control
		''' is found.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			End If
			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			' note - don't check for control.Focusable here; the custom radio button only handles focus with code
			' interestingly - radio buttons claim false for the Focusable property, however the arrow keys work,
			' even when the radio button does not have a manual key shortcut defined
			' it may come down to checking of other properties such as Enabled later on
			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, True, currentIndex, limit)
			Else
				Return nextControl
			End If


		End Function

		''' <summary>
		''' Delegates to the form's own SelectNextControl with tab stops only, nested controls and
		''' wrapping. Unlike GetNextControl, it wraps around and has no step limit.
		''' </summary>
		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub


	End Class
End Namespace
