' Sets up and runs the household member editor dialog on top of the framework's base screen
' configuration. Initialise sizes and titles the dialog, stops if the user is denied "TDO
' Submissions" access, builds the screen's parts and passes each one this configuration, and then
' runs the custom initialisation. ShowScreen clears cached data, calls Refresh, and only then
' marks the screen as initialised. Refresh reloads the controls when needed, runs PostInitialise
' on the first pass only, and then reapplies permissions, the subtitle and state. Any failure sets
' abort-and-close and is reported to MainForm as a critical screen error.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms

Imports TELRAREL.Common

Namespace TaxHousehold.Editor

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Public Properties "

		''' <summary>
		''' Set in Initialise by casting the framework's spawn parameters to this screen's type.
		''' </summary>
		Public Property SpawnParameters As SpawnParameters

#End Region


#Region " Friend Properties "

		''' <summary>
		''' Holds the result of PostInitialise. Refresh reads HasMessage and IsValidation from it to
		''' decide whether to close quietly or raise a ScreenDataException.
		''' </summary>
		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

		Friend Property IsCloseOnSave As Boolean = True

		Friend Property IsResetOnSave As Boolean = False


		''' <summary>
		''' Typed As Object, so calls such as ActiveControl, GetNextControl and SelectNextControl on
		''' it are resolved at run time against the dialog form.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return Me.DialogForm
			End Get
		End Property

#End Region


#Region " Private Properties "

		''' <summary>
		''' Each collaborator is created once in Initialise and receives this configuration.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

#End Region


#Region " Friend Read-Only Properties "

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


		''' <summary>
		''' Casts the base class's _fields to this screen's Fields type. It is Nothing until
		''' Initialise has created it.
		''' </summary>
		Friend ReadOnly Property Fields As Fields
			Get
				Return DirectCast(_fields, Fields)
			End Get
		End Property


		''' <summary>
		''' Requires a focused control, because it reads the Name of ActiveControl.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return (Me.Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property


		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region


#Region " Iniialise Methods "

		''' <summary>
		''' Sets IsInitialised back to False so that the next Refresh reloads the controls and runs
		''' PostInitialise again. It also clears any earlier abort flag.
		''' </summary>
		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			Me.IsInitialised = False
			Me.ClearAbortAndClose()

			MyBase.DialogWidth = 620
			MyBase.DialogHeight = 429
			MyBase.ScreenName = "TaxHousehold.Editor"
			MyBase.ScreenTitle = "Household Member"

			' Check that the user has permission to see this screen.
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
				Return
			End If

			Try

				' Each part is created only when it is Nothing, so a repeat Initialise keeps the
				' existing instances and the Controller does not attach its event handlers twice.
				' Fields and BusinessLogic must exist before the Controller, because its
				' constructor reads both.
				If _fields Is Nothing Then _fields = New TaxHousehold.Editor.Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New TaxHousehold.Editor.CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New TaxHousehold.Editor.DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New TaxHousehold.Editor.BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New TaxHousehold.Editor.Controller(Me)
				If _view Is Nothing Then _view = New TaxHousehold.Editor.View(Me)

				' Runs last, after every part exists.
				_customMethods.Initialise()

			Catch sdEx As Common.Structures.ScreenDataException
				' A ScreenDataException passes its own message, parameter text and user message on
				' to the abort. Any other exception falls through to the generic catch, which
				' leaves those arguments as defaults.
				SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage, , , "Initialise")
			Catch ex As Exception
				SetAbortAndClose(ex, , , , , , "Initialise")
			Finally
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub


		''' <summary>
		''' Applies the permission type to every data control and its label, and to the save and
		''' delete buttons. The cancel button is not included.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()

			Dim screenFields As Fields = Me.Fields

			screenFields.EndDateDatePicker.ControlPermissions.ApplyPermissionType()
			screenFields.EndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
			screenFields.FirstNameTextBox.ControlPermissions.ApplyPermissionType()
			screenFields.FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			screenFields.HouseholdDaysTextBox.ControlPermissions.ApplyPermissionType()
			screenFields.HouseholdDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
			screenFields.LastNameTextBox.ControlPermissions.ApplyPermissionType()
			screenFields.LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			screenFields.OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
			screenFields.OtherRelationshipTextTextBox_Label.ControlPermissions.ApplyPermissionType()
			screenFields.StartDateDatePicker.ControlPermissions.ApplyPermissionType()
			screenFields.StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
			screenFields.TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
			screenFields.TaxRelationshipIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			screenFields.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			screenFields.TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

			screenFields.MainSaveButton.ControlPermissions.ApplyPermissionType()
			screenFields.MainDeleteButton.ControlPermissions.ApplyPermissionType()

		End Sub

#End Region


#Region " Show Main Screen "

		Public Overrides Sub ShowScreen()

			' The cached record and both combo caches are cleared while IsSuppressEvents is True,
			' and the flag is turned off again before Refresh runs.
			Settings.WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = Nothing
			SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
			Settings.WFSV.IsSuppressEvents = False

			' IsInitialised is still False at this point, so Refresh takes its first-pass path: it
			' reloads the controls and runs PostInitialise. Only after that does ShowScreen set
			' the flag to True.
			Refresh()

			Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
			Me.DataBinder.SetControlInitialValues()
			Me.IsInitialised = True
		End Sub

#End Region


#Region " Refresh Control "

		Public Overrides Sub Refresh()

			Try

				' Refresh the cached Data and set some other framework specific stuff.
				If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
					_dataBinder.RefreshControls()
				End If

				' If (first time or cached data has been refreshed)
				'		Then apply custom screen code as necessary.
				Me.IsContentShowing = True

				If Me.IsInitialised = False Then

					' If the result is a validation message, it is shown in an OK box and the
					' dialog closes through ValidateAndClose. Any other message is thrown as a
					' ScreenDataException, which the catch below turns into abort-and-close.
					Me.CustomMethodResult = _customMethods.PostInitialise()
					If Me.CustomMethodResult.HasMessage Then
						If Me.CustomMethodResult.IsValidation Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
							Me.ValidateAndClose()
							Return
						Else
							Throw New Common.Structures.ScreenDataException(Me.CustomMethodResult)
						End If
					End If

				End If

				' Enable/ disable controls.
				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Programmatic, Nothing)

				' refresh controls
				Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle

				_businessLogic.RefreshState()
				' Focus is set only after the control permissions and state have been applied.
				SelectInitialControl()

				If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Refresh")
			Catch ex As Exception
				SetAbortAndClose(ex, , , , , , "Refresh")
			Finally
				' Validation closes are not reported as critical errors. Only aborts that are not
				' validations reach MainForm.ScreenCriticalError.
				If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

#End Region


#Region " GetScreenView "

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

			Return _view.CreateScreen()

		End Function

#End Region


#Region " KeyDown "

		Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

			_businessLogic.KeyDown(key)

		End Sub

#End Region


#Region " Set Next Available Control "

		Public Overrides Sub SelectInitialControl()

			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				Me.SelectFirstControl()
			End If

		End Sub


		''' <summary>
		''' Steps to the next control and skips any control without TabStop by recursing. Each call
		''' adds one to currentIndex, and the search returns Nothing once currentIndex passes limit.
		''' With the default limit of 50, the 51st call stops the search. Recursive steps always
		''' move forward, whatever isForward was on the first call.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

			currentIndex += 1

			If currentIndex > limit Then
				Return Nothing
			End If

			Dim ctl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
				Return Me.GetNextControl(currentControl:=ctl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
			End If

			Return ctl

		End Function


		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub


		Friend Sub SelectFirstControl()

			' Passing the form itself as the starting control selects its first tab-stop control,
			' searching nested controls and wrapping. If that control is a NonMaskedTextBox, its
			' selection is then reset.
			Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)

			If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If

		End Sub

#End Region

	End Class

End Namespace
