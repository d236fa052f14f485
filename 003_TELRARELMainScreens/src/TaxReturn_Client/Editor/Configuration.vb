' Sets up and runs a personal-details editing dialog. Initialise checks a security permission,
' then builds the fields, custom methods, data binder, business logic, controller and view,
' passing each this instance, and finally calls CustomMethods.Initialise. ShowScreen clears cached
' screen data, runs Refresh, then has the data binder set initial values before marking the screen
' initialised. Refresh reloads controls only when needed and re-applies permissions and state.
' Failures in Initialise and Refresh go through SetAbortAndClose and are reported to the main form
' as critical errors.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_Client.Editor

	Public Class Configuration 
		Inherits RalnoRo.WinForms.Base.Configuration
        ''' <summary>
        ''' Shadows the base Fields. It returns the field set that Initialise creates the first time
        ''' it gets past the permission check, and Nothing before then.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton". The check goes by
        ''' name, so any control with that name counts.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl().Name = "CancelButton"
            End Get
        End Property

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Private _SpawnParameters As SpawnParameters
        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        Private _CustomMethodResult As Common.Structures.ICustomMethodResult
        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As Common.Structures.ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property

        Private _IsCloseOnSave As Boolean = True
        Friend Property IsCloseOnSave As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property

        Private _IsResetOnSave As Boolean = False
        Friend Property IsResetOnSave As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(value As Boolean)
                _IsResetOnSave = value
            End Set
        End Property

        ''' <summary>
        ''' Has no As clause, so it returns Object, and calls made through it, such as ActiveControl
        ''' and GetNextControl, are late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen()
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

        Public Overrides Sub Initialise( spawnParameters As Interfaces.ISpawnParameters)
			' The parameters are stored before the permission check, so they are kept even when
			' access is denied.
			Me.SpawnParameters = spawnParameters
			' IsInitialised and the abort flag are reset so a failure from an earlier call does
			' not carry over; ShowScreen sets IsInitialised back to True.
			IsInitialised = False
            Me.ClearAbortAndClose()

            Me.DialogWidth = 420
            Me.DialogHeight = 487
            ScreenName = "TaxReturn_Client.Editor"
            ScreenTitle = "Personal Details"

            ' When the group is AccessDenied, the method returns before any collaborator is built,
            ' so on a first call Fields, DataBinder and BusinessLogic stay Nothing.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = Security.PermissionType.AccessDenied Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                Return
            End If

			Try

				' Each object is created only while still Nothing, so repeated calls reuse them.
				' The order matters: Controller's constructor reads Fields and BusinessLogic to
				' attach handlers, so both must exist before it.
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
				
				' This runs on every call, including calls where every object already existed.
				_customMethods.Initialise()

			Catch e As Common.Structures.ScreenDataException
				' A ScreenDataException also carries its parameter text and user message; any
				' other exception is passed on its own.
				Me.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ex)
			Finally
				' The critical error is raised only when one of the catches has set the abort
				' flag, because ClearAbortAndClose cleared it at the start.
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
			
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			' Each input and its label, plus MainSaveButton, get their permission type applied.
			With Me.Fields
            .BirthDateDatePicker.ControlPermissions.ApplyPermissionType()
            .BirthDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .CompositeSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
            .CompositeSocialSecurityNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
            .EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FirstNameTextBox.ControlPermissions.ApplyPermissionType()
            .FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LastNameTextBox.ControlPermissions.ApplyPermissionType()
            .LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MiddleNameTextBox.ControlPermissions.ApplyPermissionType()
            .MiddleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OccupationTextBox.ControlPermissions.ApplyPermissionType()
            .OccupationTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PhoneCodeCountryIDComboBox.ControlPermissions.ApplyPermissionType()
            .PhoneCodeCountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .PhoneNoTextBox.ControlPermissions.ApplyPermissionType()
            .PhoneNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SexIDComboBox.ControlPermissions.ApplyPermissionType()
            .SexIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
		End Sub

		Public Overrides Sub ShowScreen()
			' Events are suppressed while the cache items are cleared, so resetting them raises no
			' handlers. They are switched back on before Refresh so its updates do fire events.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
            SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SexIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
			
			Me.Refresh()

			' Pressing Enter in the dialog now triggers the save button.
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			' IsInitialised is still False during the Refresh above, which makes it reload the
			' controls before initial values are set.
			_dataBinder.SetControlInitialValues()
			
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded when the screen is not yet initialised, the binder has
				' unsaved changes, or the screen data is invalid. An initialised, clean and valid
				' screen skips the reload.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True

				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initialised, Nothing)
				_businessLogic.RefreshState()
				
				SelectInitialControl()
				
				If RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

				
			Catch e As Common.Structures.ScreenDataException
				Me.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
			Catch ex As Exception 
				Me.SetAbortAndClose(ex)
			Finally
				' Unlike Initialise, the critical error is suppressed when IsNotValidation is set.
				If Me.IsAbortAndClose AndAlso Not Me.IsNotValidation Then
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
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

        ''' <summary>
        ''' Walks the tab order, recursing past controls whose TabStop is False. currentIndex counts
        ''' steps: starting from 0, a control reached after skipping two non-tab-stops is returned
        ''' at step 3. Past limit (50 by default), or when no next control exists, it returns
        ''' Nothing.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control
            currentIndex = currentIndex + 1

            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl = CType(Screen.GetNextControl(currentControl, isForward), Windows.Forms.Control)

            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            End If

            Return nextControl
        End Function

        Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
            ' The flags select tab-stop controls only, include nested controls, and wrap around at
            ' the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab stop. A NonMaskedTextBox that
			' receives focus then has its selection reset.
			Screen.SelectNextControl(Screen, True, True, True, True)
			If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, Controls.TextBoxes.NonMaskedTextBox).ResetSelection
			End If
		End Sub

	End Class

End Namespace
