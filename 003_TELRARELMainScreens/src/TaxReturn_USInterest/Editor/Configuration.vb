' Sets up and drives the US bank interest editor screen. Initialise checks security and then
' creates the fields, custom methods, data binder, business logic, controller and view, handing
' each this configuration so they share one set of state. ShowScreen clears cached screen and grid
' data, then calls Refresh. Refresh rebinds controls when needed, refreshes the grid, permissions
' and state, and focuses the first control. Initialise must run before ShowScreen or Refresh,
' because Refresh uses the data binder and business logic without checking for Nothing. Errors in
' either are turned into an abort-and-close, which the main form reports as a critical error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Form
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main


Namespace TaxReturn_USInterest.Editor

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Private _customMethods As CustomMethods
        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As ICustomMethodResult

        Private _IsCloseOnSave As Boolean
        Private _IsResetOnSave As Boolean


        ''' <summary>
        ''' Both save flags start False, and ShowScreen sets IsCloseOnSave back to False each time
        ''' the screen is shown.
        ''' </summary>
        Public Sub New()
            IsCloseOnSave = False
            IsResetOnSave = False
        End Sub


        Public Property SpawnParameters As SpawnParameters
            Get
                Return Me._SpawnParameters
            End Get
            Set(value As SpawnParameters)
                Me._SpawnParameters = value
            End Set
        End Property

        Friend Property CustomMethodResult As ICustomMethodResult
            Get
                Return Me._CustomMethodResult
            End Get
            Set(value As ICustomMethodResult)
                Me._CustomMethodResult = value
            End Set
        End Property

        Friend Property IsCloseOnSave As Boolean
            Set(value As Boolean)
                Me._IsCloseOnSave = value
            End Set
            Get
                Return Me._IsCloseOnSave
            End Get
        End Property

        Friend Property IsResetOnSave As Boolean
            Get
                Return Me._IsResetOnSave
            End Get
            Set(value As Boolean)
                Me._IsResetOnSave = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as Object, so calls through it such as ActiveControl and SelectNextControl are
        ''' resolved at run time against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
			Get
				Return DialogForm
			End Get
		End Property

		Friend ReadOnly Property BusinessLogic As BusinessLogic
			Get
				Return Me._businessLogic
			End Get
		End Property

		Friend ReadOnly Property DataBinder As DataBinder
			Get
				Return Me._dataBinder
			End Get
		End Property

		Friend ReadOnly Property Fields As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' Matches on the focused control's Name, so renaming the cancel button's control breaks
		''' this check.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property


		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return Me._customMethods
			End Get
		End Property


		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			' to run some code before the screen is initialised when the screen is freshly spawned
            Me.SpawnParameters = spawnParameters
			' Cleared so that the first Refresh after spawning always rebinds controls from the
			' data.
			IsInitialised = False
			ClearAbortAndClose()
			DialogWidth = 920
			DialogHeight = 554
            ScreenName = "TaxReturn_USInterest.Editor"
            ScreenTitle = "US Bank Interest"

			' Check security
            If WFSV.CurrentUser.SecurityContext.GetPermissionType(Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS, False) = PermissionType.AccessDenied Then
                ' Returns before any collaborator is created, so Fields, DataBinder and
                ' BusinessLogic stay Nothing for a denied user.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS), "You do not have permission to access to this screen")
				Return
			End If


			Try

				' Each collaborator is created only when missing, so re-initialising the same
				' configuration keeps the existing instances and their state. Custom methods are
				' initialised only after all of them exist.
				If (Fields Is Nothing) Then
					_fields = New Fields(configuration:=Me)
				End If

				If (CustomMethods Is Nothing) Then
					_customMethods = New CustomMethods(config:=Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(configuration:=Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(config:=Me)
				End If

				If _controller Is Nothing Then
					_controller = New Controller(config:=Me)
				End If

				If _view Is Nothing Then
					_view = New View(config:=Me)
				End If

				' Configure the Screen's Custom Methods
				CustomMethods.Initialise()

			Catch ex As ScreenDataException
				' A ScreenDataException passes its parameter text and user message through, while
				' any other exception is passed on its own.
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
                ' Runs on success as well, so the main form is only told when one of the catches
                ' set the abort flag.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

		End Sub


		Public Overrides Sub ApplyInitialPermissions()
			' Only the two answer combo boxes, their labels, the add button and the save button
			' get their permissions applied here.
			With Fields
                .USInterestForm1099AnswerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .USInterestForm1099AnswerTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .USInterestYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .USInterestYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxInterest_USButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub


		Public Overrides Sub ShowScreen()
			' Events are suppressed while caches and the grid are cleared, so controls do not
			' react to the reset. They are switched back on before Refresh so that binding can
			' raise them.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing
            SCREENDATA.USInterestForm1099AnswerTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.USInterestYNAnswerIDComboBox_CACHEITEM = Nothing
            GRID_DATA.CacheItem = Nothing

			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False

			' DataBind the Screen and perform any neccessary initialisation before the screen is displayed
			Refresh()
            ' Makes Enter press the save button.
            CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsCloseOnSave = False
            ' Set last, so the Refresh above still sees an uninitialised screen and always
            ' rebinds.
            IsInitialised = True
		End Sub


		Public Overrides Sub Refresh()
			Try
				' to perform any business logic to position controls when the screen is refreshed after initialisation
				' or when the screen is regaining focus

				If Not (IsInitialised) OrElse (_dataBinder.IsDirty) OrElse (Not SCREENDATA.IsValid) Then
					_dataBinder.RefreshControls()
				End If


				' Set just before the test, so the grid refresh always runs.
				IsContentShowing = True

				If IsContentShowing Then
                    _businessLogic.RefreshGrids_MainTab()
				End If

                ' If the grid refresh aborted the screen, permissions, state and focus are
                ' skipped.
                If IsAbortAndClose Then
                    Exit Sub
                End If
                _businessLogic.Main_RefreshControlPermissions()
                _businessLogic.RefreshState()
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
                ' Unlike Initialise, this also requires IsNotValidation before reporting a
                ' critical error.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

		End Sub


		Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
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


		''' <summary>
		''' Recursively skips controls that are not tab stops, counting calls so the search is
		''' bounded. For example, with the default limit of 50, the first call makes currentIndex 1,
		''' and the 51st nested call returns Nothing. It also returns Nothing when the form has no
		''' next control.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			currentIndex += 1

			If (currentIndex > limit) Then Return Nothing

			Dim control As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If Not (control Is Nothing) AndAlso (Not control.TabStop) Then Return GetNextControl(currentControl:=control, isForward:=True, currentIndex:=currentIndex, limit:=limit)

			Return control

		End Function


		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Moves only through tab stops, including nested children, and wraps past the last
			' control back to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub


		Friend Sub SelectFirstControl()

			' Starting from the form itself selects its first tab stop.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
				CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
			End If

		End Sub


    End Class

End Namespace
