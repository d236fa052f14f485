' Configures and drives a dialog editor for one tax return's foreign financial asset record, which
' has a yes/no answer combo box and a country text box. Initialise checks the user's permission
' and builds the helpers. Each helper holds this configuration, so DataBinder, BusinessLogic,
' Controller and View reach one another through it. ShowScreen must follow Initialise: it clears
' cached data and calls Refresh, which reloads controls through DataBinder and then lets
' BusinessLogic refresh permissions and state. Errors in setup or refresh become an
' abort-and-close that is reported to the main form.
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_FATCAAsset.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Property SpawnParameters As SpawnParameters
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Screen is typed Object, so ActiveControl and Name are resolved late-bound at run
                ' time; the result is True only while the control named "CancelButton" has focus.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Overloads Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Reset so the next Refresh treats the screen as not yet loaded, and RefreshControls
            ' rebuilds every field from SpawnParameters.
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 610
            DialogHeight = 255
            ScreenName = "TaxReturn_FATCAAsset.Editor"
            ScreenTitle = "Specified Foreign Financial Assets"
            ' A user with AccessDenied on this group is rejected before any helper is created.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) =
            RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied("User has Access Denied permission for TDO Submissions Security Group",
                                     "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                ' Each helper is created only once, even if Initialise runs again. The order
                ' matters: Controller's constructor attaches handlers from Fields to BusinessLogic
                ' methods, so both must exist before it.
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

            Catch screenDataException As Common.Structures.ScreenDataException

                SetAbortAndClose(screenDataException, screenDataException.Message,
                                     screenDataException.ParameterText, screenDataException.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally

                ' Runs after either catch, so an abort raised while building helpers is reported;
                ' the access-denied exit above returns before the Try and never reaches this.
                If IsAbortAndClose Then

                    MainForm.ScreenCriticalError(Me)

                End If

            End Try

        End Sub

        Public Overloads Overrides Sub ApplyInitialPermissions()

            With Fields

                ' Permissions are applied to each input control and its label separately, then to
                ' the save button.
                .FATCAAssetYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .FATCAAssetYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .FBARAssetCountryTextTextBox.ControlPermissions.ApplyPermissionType()
                .FBARAssetCountryTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()


            End With

        End Sub

        Overloads Overrides Sub ShowScreen()

            ' Events are suppressed while the cached record and lookup are cleared, so no change
            ' handlers fire, and the first Refresh fetches fresh data.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.FATCAAssetYNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            Refresh()

            ' Pressing Enter in the dialog then triggers the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            DataBinder.SetControlInitialValues()

            ' Set last, so the Refresh above ran with IsInitialised False and reset every field;
            ' later refreshes skip that reset.
            IsInitialised = True

        End Sub

        Overloads Overrides Sub Refresh()

            Try
                ' Controls reload on first show, when DataBinder reports changes, or when cached
                ' data is no longer valid; otherwise only permissions, state and focus are
                ' refreshed.
                If Not IsInitialised OrElse
                           DataBinder.IsDirty OrElse
                           Not SCREENDATA.IsValid Then

                    DataBinder.RefreshControls()

                End If

                IsContentShowing = True

                BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NoInteraction)

                BusinessLogic.RefreshState()

                SelectInitialControl()

                If Common.Helpers.RENNONOR.IsRefreshMenuCount Then

                    MainForm.RefreshMenuItems()

                End If

            Catch screenDataException As Common.Structures.ScreenDataException

                SetAbortAndClose(screenDataException, screenDataException.Message,
                                     screenDataException.ParameterText, screenDataException.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally

                ' Unlike Initialise, the report here also requires IsNotValidation, so a
                ' validation-caused abort is not raised as a critical error.
                If IsAbortAndClose AndAlso IsNotValidation Then

                    MainForm.ScreenCriticalError(Me)

                End If

            End Try

        End Sub

        Overloads Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Overloads Overrides Sub KeyDown(ByVal key As KeyEventArgs)

            BusinessLogic.KeyDown(key)

        End Sub

        Overloads Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then

                InitialControl.Focus()
                InitialControl.Select()

            Else

                SelectFirstControl()

            End If

        End Sub

        Friend Function GetNextControl(ByVal currentControl As Control,
                                       ByVal isForward As Boolean,
                                       Optional ByVal currentIndex As Integer = 0,
                                       Optional ByVal limit As Integer = 50) As Control

            ' The first call raises currentIndex from 0 to 1. With the default limit of 50, at
            ' most 50 candidates are examined, and the 51st call returns Nothing, which ends the
            ' search when no tab-stop control is found.
            currentIndex += 1

            ' The End of the Road?

            If currentIndex > limit Then

                Return Nothing

            Else

                Dim candidate As Control = Screen.GetNextControl(currentControl, isForward)

                ' A candidate without TabStop is skipped by recursing from it, and the recursive
                ' step always moves forward; a Nothing candidate is returned as is.
                If candidate IsNot Nothing AndAlso Not candidate.TabStop Then

                    Return GetNextControl(candidate, True, currentIndex, limit)

                Else

                    Return candidate

                End If

            End If

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control,
                                     ByVal isForward As Boolean)

            ' The True arguments are tabStopOnly, nested and wrap, so focus can enter nested
            ' containers and wrap past the last control.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Starting from the form itself selects its first tab-stop control.
            Screen.SelectNextControl(Screen, True, True, True, True)

            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then

                CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

            End If

        End Sub


    End Class

End Namespace
