' Sets up and coordinates the team leave blackout editor dialog. Initialise first checks the
' user's permission for the User Data Admin group. It then creates Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View once each, passing each of them this object.
' ShowScreen runs Refresh, which reloads controls when needed, asks BusinessLogic to recompute
' permissions and state, and then focuses a starting control. Key presses go to BusinessLogic, and
' the focus helpers at the end move between tab stops on the dialog form.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Services
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Namespace TeamLeaveBlackout.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' This holds the parameters the screen was opened with; after a save, BusinessLogic
        ''' overwrites its TeamLeaveBlackoutID before refreshing.
        ''' </summary>
        Private _SpawnParameters As SpawnParameters

        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get

            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
        ''' <summary>
        ''' With these defaults a successful save closes the dialog with OK; MainSaveButton_Click
        ''' shows how the other combinations refresh the screen instead.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Because this is typed as Object, calls such as ActiveControl, GetNextControl and
        ''' SelectNextControl are resolved at run time against the dialog form.
        ''' </summary>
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' This compares the focused control's Name with the literal text CancelButton.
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

        ''' <summary>
        ''' When the user is denied the User Data Admin group, this returns before any screen object
        ''' is created; every other permission type carries on.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 320
            DialogHeight = 255
            ScreenName = "TeamLeaveBlackout.Editor"
            ScreenTitle = "Team Leave Blackout"

            If (WFSV.CurrentUser.SecurityContext.GetPermissionType("User Data Admin") = PermissionType.AccessDenied) Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "User Data Admin"), "You do not have permission to access to this screen")
                Return
            End If

            Try
                ' The null checks make a repeated Initialise reuse the objects it already built
                ' instead of creating new ones.
                If (_fields Is Nothing) Then
                    _fields = New Fields(Me)
                End If

                If (_customMethods Is Nothing) Then
                    _customMethods = New CustomMethods(Me)
                End If

                If (_dataBinder Is Nothing) Then
                    _dataBinder = New DataBinder(Me)
                End If

                If (_businessLogic Is Nothing) Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                If (_controller Is Nothing) Then
                    _controller = New Controller(Me)
                End If

                If (_view Is Nothing) Then
                    _view = New View(Me)
                End If

                ' This is called only after every member object exists.
                _customMethods.Initialise()

            Catch excp As ScreenDataException
                SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage)
            Catch excp As Exception
                SetAbortAndClose(excp)
            Finally
                If (IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .FromDateDatePicker.ControlPermissions.ApplyPermissionType()
                .FromDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .ToDateDatePicker.ControlPermissions.ApplyPermissionType()
                .ToDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        ''' <summary>
        ''' Events are held back only while the cached item is cleared. Refresh then reloads the
        ''' controls because IsInitialised is still False from Initialise. IsInitialised turns True
        ''' only at the end, so later refreshes skip the reload unless the data is dirty or
        ''' SCREENDATA is not valid.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            ' Pressing Enter in the dialog now clicks the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded on the first show, when there are unsaved edits, or when
                ' SCREENDATA reports itself not valid; otherwise only permissions, state and focus
                ' are refreshed.
                If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid) Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh)
                _businessLogic.RefreshState()
                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch excp As ScreenDataException
                SetAbortAndClose(excp, excp.Message, excp.ParameterText, excp.UserErrorMessage)
            Catch excp As Exception
                SetAbortAndClose(excp)
            Finally
                ' Unlike the BusinessLogic handlers, this raises the critical error only when
                ' IsNotValidation also holds.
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
        ''' When no initial control has been set, focus falls back to the first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If (InitialControl IsNot Nothing) Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Steps to the next control in tab order and recurses past any control whose TabStop is
        ''' False. The index counts the steps taken, so with the default limit of 50 the 51st step
        ''' returns Nothing instead of recursing again.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0,
        Optional ByVal limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then
                'HACK: Don't go into an infinite recursion scenario 
                Return Nothing
            End If

            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
                Return GetNextControl(ctl, True, currentIndex, limit)
            Else
                Return ctl
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' wrap:=True lets F7 and F8 cycle past the last or first control instead of stopping
            ' there.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop. If that control is a
            ' NonMaskedTextBox, its selection is then reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If (TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox) Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class
End Namespace
