' Sets up and drives the address editor dialog. Initialise checks the user's permission, then
' builds the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View objects. Each
' is handed this configuration, so they reach one another through its properties. ShowScreen
' clears the cached screen data, calls Refresh, makes Enter press Save and only then marks the
' screen initialised, so the first Refresh runs with IsInitialised still False. Refresh reloads
' the controls when needed, runs the post-initialise custom step on that first pass, and reapplies
' permissions and state. Exceptions in Initialise or Refresh go to SetAbortAndClose, and a set
' abort flag is reported to MainForm as a critical screen error.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Address.Editor

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		#Region "Variables"
		#Region "Private"
		''' <summary>
		''' Collaborators are created once in Initialise, each with a reference back to this
		''' configuration; they stay Nothing if permission is denied or construction fails.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
		Private _SpawnParameters As SpawnParameters
		Private _CustomMethodResult as Common.Structures.ICustomMethodResult

		''' <summary>
		''' By default a successful save closes the dialog rather than resetting it; both flags are
		''' only stored here and exposed through IsCloseOnSave and IsResetOnSave.
		''' </summary>
		Private _IsCloseOnSave As Boolean = True
		Private _IsResetOnSave As Boolean = False

		#End Region
		#End Region

		#Region "Properties"
		#Region "Public"
		Public Property SpawnParameters As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

		#End Region
		#Region "Friend"

		''' <summary>
		''' Filled by Refresh from CustomMethods.PostInitialise on the first pass and stays Nothing
		''' until then.
		''' </summary>
		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
			Get
				return _CustomMethodResult
			End Get
			Set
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

		''' <summary>
		''' Declared without a type, so it returns Object and member calls through it, such as
		''' ActiveControl and GetNextControl, are resolved at run time against DialogForm.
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
				Return _fields
			End Get
		End Property

		''' <summary>
		''' Compares the focused control's Name with the text CancelButton, not the control
		''' instance, so it depends on the button's Name property.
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
		#End Region

		#Region "Public Methods"

		''' <summary>
		''' The spawn parameters are stored first because DataBinder.RefreshControls later reads
		''' AddressID and IsUS from them. IsInitialised is set False here and only set True at the
		''' end of ShowScreen, which is how RefreshControls and Refresh tell the first load from
		''' later ones.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters

			IsInitialised = False

			' Clears abort state left from an earlier run, so the Finally block below reacts only
			' to failures from this call.
			ClearAbortAndClose()

			DialogWidth = 520
			DialogHeight = 371
			ScreenName = "Address.Editor"
			ScreenTitle = "Address"

			' Permission is checked before any collaborator is built; on a denial AccessDenied
			' receives a log text and a user message and nothing else is created.
			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied("User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
			Else
				Try
					' Creation order matters: Controller's constructor reads Fields and
					' BusinessLogic through this configuration to attach handlers, so both must
					' exist before it.
					_fields = New Fields(Me)

					_customMethods = New CustomMethods(Me)
                    _dataBinder = New DataBinder(Me)
                    _businessLogic = New BusinessLogic(Me)
                    _controller = New Controller(Me)
                    _view = New View(Me)

					' Called only after every collaborator has been assigned.
					_customMethods.Initialise()
				Catch ex As Common.Structures.ScreenDataException
					SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    SetAbortAndClose(ex)
                Finally
                    ' Whichever catch ran, a set abort flag is escalated to MainForm; on success
                    ' the flag stays cleared.
                    If IsAbortAndClose Then
                        MainForm.ScreenCriticalError(Me)
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Applies each control's configured permission type to every field, its label and three
        ''' action buttons; MainCancelButton is not included here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            '------------------------------------------------------------------------------------------------------------ 
            With Fields
                .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .CountyTextBox.ControlPermissions.ApplyPermissionType()
                .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()

                .PostCodeTextBox.ControlPermissions.ApplyPermissionType()
                .PostCodeTextBox_Label.ControlPermissions.ApplyPermissionType()

                .StreetAddressTextBox.ControlPermissions.ApplyPermissionType()
                .StreetAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

                .TownTextBox.ControlPermissions.ApplyPermissionType()
                .TownTextBox_Label.ControlPermissions.ApplyPermissionType()

                .USStateIDComboBox.ControlPermissions.ApplyPermissionType()
                .USStateIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

            '------------------------------------------------------------------------------------------------------------ 
        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached items are cleared so no handler reacts to the
            ' reset.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing 'Do this because CacheItem never becomes nothing so rebinding controls will never be triggered
            SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing 'Do this because CacheItem never becomes nothing so rebinding controls will never be triggered
            SCREENDATA.USStateIDComboBox_CACHEITEM = Nothing 'Do this because CacheItem never becomes nothing so rebinding controls will never be triggered
            WFSV.IsSuppressEvents = False
            
            ' On the first show IsInitialised is still False, so this Refresh fully rebinds the
            ' controls and runs PostInitialise.
            Refresh

            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl 'Set enter in form to click Save button
            ' Relabelled for this screen only; its click still goes to
            ' BusinessLogic.DeleteButton_Click as wired by Controller.
            Fields.MainDeleteButton.Caption = "Clear"

            DataBinder.SetControlInitialValues()

            ' Set after Refresh so later Refresh calls skip the first-pass work.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded on the first pass, when the binder reports unsaved
                ' changes, or when SCREENDATA reports itself invalid; otherwise current values are
                ' kept.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True
                
                ' First pass only. A validation message from PostInitialise is shown and the
                ' screen closes through ValidateAndClose; any other message is thrown as
                ' ScreenDataException and handled by the catch below.
                If Not IsInitialised Then
				   CustomMethodResult = _customMethods.PostInitialise()
                   if CustomMethodResult.HasMessage then
                       if CustomMethodResult.IsValidation Then
                           MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                           ValidateAndClose()
                           Exit Sub
                       else
                           Throw New Common.Structures.ScreenDataException(CustomMethodResult)
                       End If
                   End If
                End If

                ' Permissions and state are recomputed on every Refresh, after any reload, so they
                ' work from the current field values.
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
	
                ' For a new address ShortAddress is cleared on the first pass and never read from
                ' a row, so the subtitle is Nothing.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
                _businessLogic.RefreshState()
                
                SelectInitialControl()

                If Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' All key handling is delegated to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Falls back to the first tab stop when no InitialControl is set.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Skips controls whose TabStop is False by calling itself from each skipped control.
        ''' currentIndex counts calls, so with the default limit of 50 the 51st call returns
        ''' Nothing. Nothing is also returned when the form finds no next control. Example: a start
        ''' control followed by two non-tab-stop controls and then a tab stop, moving forward: call
        ''' 1 skips the first, call 2 skips the second, and call 3 returns the third.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Windows.Forms.Control
            currentIndex += 1

            'Add limit check, otherwise, if there is a code "oversight", this will run in an endless loop instead of the correct control being selected.
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim foundControl As Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)

            If foundControl IsNot Nothing AndAlso Not foundControl.TabStop Then
                'If control's tabstop is false, then it cannot be selected so move on, otherwise, continue on and use found control.
                Return GetNextControl(foundControl, True, currentIndex, limit)
            Else
                Return foundControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
            ' The three True arguments are the WinForms tabStopOnly, nested and wrap flags, so the
            ' search keeps to tab stops, enters containers and wraps past the last control.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        ''' <summary>
        ''' Starts the search from the form itself; a NonMaskedTextBox that ends up focused has
        ''' ResetSelection called on it.
        ''' </summary>
        Friend Sub SelectFirstControl()
            Screen.SelectNextControl(Screen, True, True, True, True)

            If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

        #End Region

    End Class

	''' <summary>
	''' Flags are set only through the constructor. CountryID_IsNotUS and CountryID_IsUS are
	''' separate values, so nothing here forces them to be opposites.
	''' </summary>
	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property CountryID_IsNotUS As Boolean
		Public ReadOnly Property CountryID_IsUS As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasNoPostCode As Boolean
		
		Public Sub New(ByVal Add As Boolean, ByVal CountryID_IsNotUS As Boolean, ByVal CountryID_IsUS As Boolean, ByVal Edit As Boolean, ByVal HasNoPostCode As Boolean)
			Me.Add = Add
			Me.CountryID_IsNotUS = CountryID_IsNotUS
			Me.CountryID_IsUS = CountryID_IsUS
			Me.Edit = Edit
			Me.HasNoPostCode = HasNoPostCode
		End Sub
	End Structure

End Namespace
