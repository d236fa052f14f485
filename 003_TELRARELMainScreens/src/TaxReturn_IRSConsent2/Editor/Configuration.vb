' Sets up and coordinates the IRS Consent 2 editor dialog, built on the RalnoRo WinForms base
' Configuration. Initialise checks the user's security group, then creates the Fields, DataBinder,
' BusinessLogic, Controller and View once each, all sharing this object. ShowScreen clears the
' cached screen data, calls Refresh, and records initial values. Refresh reloads controls only
' when needed, then recomputes permissions and state through BusinessLogic. The class also
' provides the focus-navigation helpers that BusinessLogic.KeyDown calls.
Imports RalnoRo.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_IRSConsent2.Editor

    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller


        Public Property SpawnParameters As SpawnParameters


        ''' <summary>
        ''' Together these decide what MainSaveButton_Click does after a successful save; by default
        ''' the dialog closes.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False


        ''' <summary>
        ''' Typed as Object, so calls such as ActiveControl, GetNextControl and SelectNextControl on
        ''' it are bound at run time against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return DialogForm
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
                Return DirectCast(_fields, Fields)
            End Get
        End Property


        ''' <summary>
        ''' Compares the active control's Name with the literal "CancelButton"; a control with any
        ''' other name gives False.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


        ''' <summary>
        ''' IsInitialised is cleared and any earlier abort is cleared before anything else, so a
        ''' re-initialised screen starts clean.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 270
            DialogHeight = 313

            ScreenName = "TaxReturn_IRSConsent2.Editor"
            ScreenTitle = "IRS Consent 2"

            ' A NoAccess permission stops the method before any component is created, leaving
            ' _fields and the other fields Nothing.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.NoAccess Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
                Return
            End If

            Try
                ' Each component is created only if missing, so later Initialise calls reuse the
                ' existing instances.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If
                If _dataBinder Is Nothing Then
                    _dataBinder = New TELRAREL.Main.Screens.TaxReturn_IRSConsent2.Editor.DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New Editor.BusinessLogic(Me)
                End If

                If _controller Is Nothing Then
                    _controller = New Editor.Controller(Me)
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
            With Fields
                ' Covers every control, including the date/time box and the labels, which
                ' RefreshState never touches.
                .IRSConsent2DateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent2DateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IRSConsent2FirstNameTextBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent2FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IRSConsent2LastNameTextBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent2LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IRSConsent2YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent2YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        ''' <summary>
        ''' The two cache entries are cleared while WFSV.IsSuppressEvents is raised. Refresh then
        ''' runs with IsInitialised still False from Initialise, so the controls are always loaded
        ''' on first show.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.IRSConsent2YNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            With Me
                ' Makes Enter act on the Save button.
                DialogForm.AcceptButton = .Fields.MainSaveButton.ButtonControl
                .DataBinder.SetControlInitialValues()
                .IsInitialised = True
            End With
        End Sub


        Public Overrides Sub Refresh()
            Try
                ' The controls are reloaded only when the screen is uninitialised, has unsaved
                ' changes, or SCREENDATA reports itself invalid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' Modal permissions must be set before RefreshState, because RefreshState is what
                ' applies the combined permissions for Save.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.DataRefresh)
                _businessLogic.RefreshState()
                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch s As ScreenDataException
                SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' IsAbortAndClose alone is not enough; IsNotValidation must also be true before
                ' the critical error is shown.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub


        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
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
        ''' Walks from currentControl, skipping controls without TabStop, and returns Nothing once
        ''' more than limit steps are taken. With the default limit of 50, at most 50 controls are
        ''' examined.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Int32 = 0, Optional ByVal limit As Int32 = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

            ' Each recursive call passes currentIndex, which is incremented on entry, so the walk
            ' always ends.
            If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function


        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' WinForms arguments in order: tab-stop controls only, include nested containers, and
            ' wrap past the last control.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub


        Friend Sub SelectFirstControl()
            ' Passing the form itself as the starting control selects its first tab-stop control.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then 'ISC-515 select text in Textbox
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub


    End Class

End Namespace
