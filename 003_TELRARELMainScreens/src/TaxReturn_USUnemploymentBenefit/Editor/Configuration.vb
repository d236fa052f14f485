' Runs a modal editor that records whether a tax return has US unemployment benefits as a Yes/No
' answer. Initialise checks the user's permission and then builds the screen's collaborators, each
' given this configuration so they can reach one another through it. ShowScreen clears the cached
' data and calls Refresh, which reloads controls through DataBinder when needed and then reapplies
' permissions and state through BusinessLogic. Any failure goes through SetAbortAndClose and is
' reported to MainForm as a critical screen error.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USUnemploymentBenefit.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        ''' <summary>
        ''' Holds the caller's parameters cast to this screen's type; RefreshControls takes the
        ''' TaxReturnID from here on first load.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Exposed as Object, so calls made through it, such as ActiveControl and GetNextControl,
        ''' are resolved late-bound at run time.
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
        ''' True only when the focused control's Name is exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            SpawnParameters = CType(spawnParams, SpawnParameters)

            ' Clearing this flag makes the next Refresh reload controls and makes RefreshControls
            ' reset its fields from the spawn parameters.
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 420
            DialogHeight = 226
            ScreenName = "TaxReturn_USUnemploymentBenefit.Editor"
            ScreenTitle = "US Unemployment Benefits"

            ' The permission check comes before any collaborator is built, so a denied user leaves
            ' without fields, controller or view being created.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                ' Order matters: Controller's constructor subscribes to events on Fields and hands
                ' them to BusinessLogic handlers, so both must exist first. Each object is created
                ' only once and is reused if Initialise runs again.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                ' A ScreenDataException supplies its own message, parameter text and user message;
                ' any other exception aborts with no extra text.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Runs after either catch, so any abort flagged during setup is reported.
                If IsAbortAndClose = True Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .USUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .USUnemploymentBenefitYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' With events suppressed, clearing the caches cannot trigger handlers. A cleared
            ' CacheItem makes SCREENDATA.IsValid return False, so the Refresh below always reloads
            ' fresh data when the screen is shown.
            WFSV.IsSuppressEvents = True          'Don't let anything fire while initialising
            CacheItem = Nothing        'Set the cache items to NULL to ensure that the screen will get Fresh, upto date data from the database.
            USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False         'OK - let events fire again.

            Refresh()
            ' Pressing Enter in the dialog now clicks the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            ' Set only after the first Refresh, so that refresh ran the first-load reset in
            ' RefreshControls.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Reloads when any one condition holds. For example, on a screen that is
                ' initialised, not dirty and has a valid cache, the reload is skipped and only
                ' permissions, state and focus are refreshed.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DisplayOnly, Nothing)
                _businessLogic.RefreshState()

                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Only aborts that are not validation failures are reported as critical.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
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
        ''' Walks past controls that are not tab stops by recursing with a counter. Each call adds
        ''' one, so with the default limit of 50 the fifty-first call returns Nothing. It also
        ''' returns Nothing when the form has no next control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += +1

            If currentIndex > limit Then
                Return Nothing
            Else
                Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
                If nextControl IsNot Nothing Then
                    If nextControl.TabStop = False Then
                        Return GetNextControl(nextControl, True, currentIndex, limit)
                    Else
                        Return nextControl
                    End If
                End If
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Only controls that are tab stops are chosen, nested controls are included and the
            ' search wraps at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects the first tab stop. If that is a
            ' NonMaskedTextBox, its selection is then reset.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End Sub

    End Class

End Namespace
