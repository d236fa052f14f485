Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Namespace CCHTaxReturnExportLog.Editor
	Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

		#Region "     'Member variable definitions"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _SpawnParameters As SpawnParameters
		Private _IsCloseOnSave As Boolean			'Set by the Dialog Controller to close the Dialog when Saving (set from the popup menu)
		Private _IsResetOnSave As Boolean			'Set by the Dialog Controller to reset the Dialog when Saving (set from the popup menu)

		#End Region

		Public Sub New()
			' Defaults: close the dialog on save and do not reset it.
			IsCloseOnSave = True
			IsResetOnSave = False
		End Sub

		#Region "     'Read-Write properties"

		Public Property SpawnParameters() As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property
		
		''' <summary>
		''' smart form
        ''' </summary>
		Friend Property IsCloseOnSave() As Boolean
			Get
				Return _IsCloseOnSave
			End Get
			Set
				_IsCloseOnSave = Value
			End Set
		End Property


		''' <summary>
		''' Repeator form
        ''' </summary>
		Friend Property IsResetOnSave() As Boolean
			Get
				Return _IsResetOnSave
			End Get
			Set
				_IsResetOnSave = Value
			End Set
		End Property

		#End Region

		#Region "     'Read only properties"

		''' <summary>
		''' Convenience property
        ''' </summary>
		Friend ReadOnly Property Screen() As Object
			Get
				Return DialogForm
			End Get
		End Property


		''' <summary>
		''' Convenience property
        ''' </summary>
		Friend ReadOnly Property BusinessLogic() As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property


		''' <summary>
		''' Convenience property
        ''' </summary>
		Friend ReadOnly Property DataBinder() As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property


		''' <summary>
		''' Convenience property
        ''' </summary>
		Friend ReadOnly Property Fields() As Fields
			Get
				Return _fields
			End Get
		End Property

		#End Region

		#Region "     'Query properties"

		''' <summary>
		''' Performs a check on the active control of the dialog
        ''' and returns a boolean value
        ''' </summary>
		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		#End Region

		#Region "     'Public methods"

		''' <summary>
		''' Instantiates and initialises the ScreenConfig object to a known state
        ''' ensuring that all editor system variables and configuration settings 
        ''' are correctly established
        ''' </summary>
		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' Stored before the access check, because RefreshControls later reads
            ' TaxReturnExportLogID from these parameters.
            Me.SpawnParameters = spawnParameters

            ' While IsInitialised is False, the next RefreshControls clears every field and takes
            ' the ID from the spawn parameters again.
            IsInitialised = False
            Me.ClearAbortAndClose()
            DialogWidth = 770
            DialogHeight = 655
            ScreenName = "CCHTaxReturnExportLog.Editor"
            ScreenTitle = "CCH Tax Return Export"

            ' Access denied exits before any parts are built, so Fields, DataBinder,
            ' BusinessLogic, Controller and View stay Nothing.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("CCH Tax Return Export Log") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                Me.AccessDenied($"User has Access Denied permission for CCH Tax Return Export Log Security Group")
                Exit Sub
            End If

            Try
                ' The order matters: Controller's constructor hooks MainCancelButton.Click to
                ' BusinessLogic.CancelButton_Click, so Fields and BusinessLogic must exist first.
                ' The Is Nothing checks keep existing instances when Initialise runs again.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Initialise")
            Catch ex As Exception
                Me.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\CCHTaxReturnExportLog\CCHTaxReturnExportLog.Editor\Configuration.vb", "Initialise")
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

		''' <summary>
		''' Assigns theme+ permissions to Fields after initialisation of configuration
        ''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .CCHExportStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .CCHExportStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .CCHReturnIDTextBox.ControlPermissions.ApplyPermissionType()
                .CCHReturnIDTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ErrorMessageTextBox.ControlPermissions.ApplyPermissionType()
                .ErrorMessageTextBox_Label.ControlPermissions.ApplyPermissionType()

                .WarningMessageTextBox.ControlPermissions.ApplyPermissionType()
                .WarningMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

		
		''' <summary>
		''' First entry point for screen - called once when the screen loads for the first time
        ''' </summary>
		Public Overrides Sub ShowScreen()
			' Drops any cached row for this screen so that the Refresh below reads from the data
			' layer. Events are suppressed while the cache changes.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItems.Remove(SCREENDATA.Key)
			SCREENDATA.CacheItem = nothing
			WFSV.IsSuppressEvents = False

			' Runs while IsInitialised is still False, so this first Refresh always reloads and
			' clears the fields first.
			Me.Refresh()
			Me.DataBinder.SetControlInitialValues()
			IsInitialised = True
		End Sub

		''' <summary>
		''' General purpose method to show the Screen with the latest status
        ''' </summary>
		Public Overrides Sub Refresh()

			Try
				' Reloads only on first show, after the data has been marked dirty, or when the
				' screen data is invalid. Otherwise the values already shown stay.
				If IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse SCREENDATA.IsValid = False Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True
				Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
				SelectInitialControl()
				' Comes after RefreshControls so that the colours use the TrafficLightID just
				' loaded.
				_businessLogic.ApplyTrafficLight()
				
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems
					
			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Refresh")
			Catch ex As Exception
				SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\CCHTaxReturnExportLog\CCHTaxReturnExportLog.Editor\Configuration.vb", "Refresh")
			Finally
				' Unlike Initialise and KeyDown, the critical-error screen is shown only when
				' IsNotValidation also holds.
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Instantiates the LayoutPanel View object on demand which draws the Screen
        ''' </summary>
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen
		End Function


		''' <summary>
		''' Executes the Delegation Method for KeyDown in the BusinessLogic module
        ''' </summary>
		Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub


		''' <summary>
		''' In the event that no hot control has been defined then attempt to set focus 
        ''' on the first tabstop control (Wheel over tabstop controls whilst pressing Alt)
        ''' </summary>
		Public Overrides Sub SelectInitialControl()
			' Does nothing when no initial control is set.
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			End If
		End Sub

		#End Region


		#Region "     'Proxy methods"

		''' <summary>
		''' Wrapper method for PMSDialog.GetNextControl
        ''' </summary>
		Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean,
									   Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
			'
			' Safeguard to avoid infinite recursion
			'
			currentIndex += 1
			' Each recursive call adds one. With the default limit of 50, Nothing is returned once
			' more than 50 controls have been stepped through.
			If currentIndex > limit Then Return Nothing

			Dim ctl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			' Controls that are not tab stops are skipped by recursing from them.
			If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
				Return GetNextControl(currentControl:=ctl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
			End If
			Return ctl
		End Function


		''' <summary>
		''' Wrapper method for PMSDialog.SelectNextControl
        ''' </summary>
		Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
			' With wrap set to True, moving past the last tab stop continues from the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		#End Region


	End Class

End Namespace
