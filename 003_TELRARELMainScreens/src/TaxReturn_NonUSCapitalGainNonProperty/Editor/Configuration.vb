' Sets up and drives a dialog editor for non-US capital gains that are not property. It holds the
' screen's collaborators, builds them on initialisation, and runs the show, refresh and focus
' steps that the base screen calls. Initialise checks the user's permission first. It then creates
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, handing each one this
' object so that later ones can reach earlier ones through the shortcut properties. ShowScreen
' clears cached data and the grid with events suppressed, then calls Refresh, which rebinds
' controls when needed, reloads the grid, applies permissions and state, and sets focus.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSCapitalGainNonProperty.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
		Private _customMethods As CustomMethods


		Private _SpawnParameters As SpawnParameters
		Private _CustomMethodResult As Structures.ICustomMethodResult
		''' <summary>
		''' ShowScreen resets this to False every time the dialog is shown, so the flag only lasts
		''' for one showing.
		''' </summary>
		Private _IsCloseOnSave As Boolean
        Private _IsResetOnSave As Boolean

#End Region

#Region "Properties"

		Public Property SpawnParameters As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(ByVal value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

		Friend Property CustomMethodResult As Structures.ICustomMethodResult
			Get
				Return _CustomMethodResult
			End Get
			Set(ByVal value As Structures.ICustomMethodResult)
				_CustomMethodResult = value
			End Set
		End Property

		Friend Property IsCloseOnSave As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(ByVal value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property

        Friend Property IsResetOnSave As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(ByVal value As Boolean)
                _IsResetOnSave = value
            End Set
        End Property

#Region "FriendShortcuts"
        ''' <summary>
        ''' Untyped shortcut to the base DialogForm; the focus helpers below call WinForms control
        ''' members on it.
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
        ''' <summary>
        ''' Hides the base Fields member with this screen's own Fields type, returning the inherited
        ''' _fields that Initialise creates.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property
        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton"; a control must have
        ''' focus, since ActiveControl is read directly.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region
#End Region

#Region "Constructors"

        Public Sub New()
            IsCloseOnSave = False
            IsResetOnSave = False
        End Sub

#End Region

#Region "Public Overridden Methods"

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 1620
            DialogHeight = 525
            ScreenName = "TaxReturn_NonUSCapitalGainNonProperty.Editor"
            ScreenTitle = "Non-US Capital Gains (Non-Property)"

            ' The permission check runs before any collaborator is built; on AccessDenied the
            ' method returns outside the Try, so nothing is created and the Finally below does not
            ' run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"))
                Exit Sub
            End If

            Try

                ' Each collaborator is built only when missing, so a repeated Initialise reuses
                ' them. The order matters: Controller's constructor reads Fields and BusinessLogic
                ' to attach handlers, so both must exist first.
                If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

				' Runs after every collaborator exists, so custom methods can use any of them.
				_customMethods.Initialise()

			Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , NameOf(Initialise))

			Catch ex As Exception
                SetAbortAndClose(ex, , , , , , NameOf(Initialise))

			Finally
                ' ClearAbortAndClose above resets the flag, so only an abort raised during this
                ' call is reported here.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()

            ' Each control is cast to BaseControl to reach ControlPermissions; the combo, its
            ' label, the add button and the save button are covered.
            With Fields

                ' Screen
                CType(.NonUSCapitalGainNonPropertyYNAnswerIDComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
				CType(.NonUSCapitalGainNonPropertyYNAnswerIDComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

				CType(.Main_AddTaxCapitalGainButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

				' Footer
				CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

			End With

		End Sub

        Public Overrides Sub ShowScreen()
            ' Events stay suppressed while the caches and grid are cleared, so handlers such as
            ' the combo's SelectedValueChanged do not fire on half-reset data; they are back on
            ' before Refresh.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing

			SCREENDATA.NonUSCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM = Nothing

			With Fields
				Grid_DATA.CacheItem = Nothing
				.Grid.Clear()
			End With

			WFSV.IsSuppressEvents = False
            Refresh()

            ' Pressing Enter on the dialog triggers the save button.
            CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl

            DataBinder.SetControlInitialValues()
            IsCloseOnSave = False
            ' Set last, so the Refresh above still sees IsInitialised as False (Initialise set it)
            ' and does a full RefreshControls.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                ' Initialise new state
                If IsInitialised = False OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' IsContentShowing was just set, so the grid reload runs on every refresh.
                If IsContentShowing Then
                    _businessLogic.RefreshGrids_MainTab()
                End If

                ' Stops when loading the grid flagged an abort, skipping permissions, state and
                ' focus; the Finally still reports it.
                If IsAbortAndClose Then
                    Exit Sub
                End If

				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
				_businessLogic.RefreshState()

				SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

			Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , NameOf(Refresh))

			Catch ex As Exception
                SetAbortAndClose(ex, , , , , , NameOf(Refresh))

			Finally
                ' The critical-error report is skipped whenever IsNotValidation is False, even if
                ' an abort was flagged.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

		''' <summary>
		''' Uses InitialControl when one is set, otherwise falls back to the first tab stop.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

#End Region

#Region "Friend Methods"

		Friend Sub SelectFirstControl()

			' Passing the screen itself as the start control, with wrap on, lands on the first
			' tab-stop control in tab order.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If

		End Sub

		''' <summary>
		''' Walks the tab order from currentControl, skipping controls whose TabStop is False. Each
		''' call raises currentIndex by one, so with the defaults the call entered with index 50
		''' returns Nothing: at most 50 lookups are made. It also returns Nothing when the form
		''' reports no further control.
		''' </summary>
		Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control

			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			End If

			Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            ' Recurses from the skipped control, carrying the count forward so the limit spans the
            ' whole walk.
            If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
                Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return nextControl
            End If

		End Function

		Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

			' Unlike GetNextControl, this wraps around and moves focus instead of returning the
			' control.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub

#End Region

	End Class

End Namespace
