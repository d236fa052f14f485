' Sets up and drives the US partnership editor dialog. Initialise checks the user's group
' permission, then creates Fields, DataBinder, BusinessLogic, Controller and View if they are
' missing, passing itself to each so they share one hub. ShowScreen clears the cached screen data,
' refreshes, makes Save the accept button and records initial values before marking the screen
' initialised. Refresh reloads controls only when needed but always recomputes permissions and
' state, then sets the initial focus. The focus-navigation helpers at the end serve
' BusinessLogic's keyboard handling.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main

Namespace TaxReturn_USPartnership.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' With these defaults, a successful save closes the dialog with OK instead of reloading
        ''' it.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False
        ''' <summary>
        ''' Typed as Object, so members used on it such as ActiveControl and SelectNextControl are
        ''' resolved at run time against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return Me.DialogForm
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True when the active control's Name is exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        ''' <summary>
        ''' The permission check runs before any helper is created, so a denied user leaves with
        ''' only the dialog size, names and cleared abort state set. Helpers are created only when
        ''' missing, so a repeated call reuses them and only resets IsInitialised and the abort
        ''' state.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 470
            DialogHeight = 255

            ScreenName = "TaxReturn_USPartnership.Editor"
            ScreenTitle = "US Partnership, Company or Trust"

            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                ' Creation happens inside Try, so a failing constructor is recorded as
                ' abort-and-close and reported instead of escaping Initialise.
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

            Catch s As ScreenDataException
                SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .USPartnershipScheduleK1AvailabilityTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .USPartnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .USPartnershipYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            'This must go at the top to prevent the overwritting of form properties after initial command has been executed as part of code management file -> This file
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.USPartnershipYNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' When ShowScreen follows Initialise, IsInitialised is still False, so this Refresh
            ' reloads every control.
            Me.Refresh()

            Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

            ' Initial values are captured after the refresh has loaded the controls, and only then
            ' is the screen marked initialised.
            Me.DataBinder.SetControlInitialValues()
            Me.IsInitialised = True

        End Sub

        ''' <summary>
        ''' Controls are reloaded only when the screen is not initialised, the DataBinder is dirty,
        ''' or the screen data is invalid. Permissions and then state are recomputed on every call,
        ''' so Save and Cancel always reflect the current dirty flag.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)

                _businessLogic.RefreshState()
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ScreenEx As ScreenDataException
                SetAbortAndClose(ScreenEx, ScreenEx.Message, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike the other handlers, the critical-error screen appears only when
                ' IsNotValidation is also true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Uses the View created in Initialise, so Initialise must run before this.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()

            ' This override can be called before the screen is loaded, so initial control may be Nothing
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Finds the next control in tab order and skips any with TabStop False by recursing with
        ''' the counter raised. Example: with limit 50, the 51st call returns Nothing, which caps
        ''' the search. A Nothing from the form returns at once.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing

            End If

            Dim targetControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If targetControl IsNot Nothing AndAlso targetControl.TabStop = False Then
                Return GetNextControl(targetControl, True, currentIndex, limit)

            Else
                Return targetControl
            End If
        End Function

        ''' <summary>
        ''' Moves focus among tab stops, going into nested containers and wrapping at either end; F7
        ''' and F8 use this.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Starting from the form itself selects its first tab stop; if that is a NonMaskedTextBox,
        ''' its selection is reset.
        ''' </summary>
        Friend Sub SelectFirstControl()
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class
End Namespace
