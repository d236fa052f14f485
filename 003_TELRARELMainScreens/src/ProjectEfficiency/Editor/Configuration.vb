' Sets up and drives the Project Efficiency Hours editor dialog: it checks the user's security
' group, creates the screen parts once, and coordinates refreshing, focus movement and key
' handling. The parts it creates (Fields, DataBinder, BusinessLogic, Controller and View) each
' receive this object and reach one another through it. ShowScreen clears cached screen data,
' refreshes, makes the save button the accept button and marks the screen initialised. Refresh
' rebinds controls only when needed, then recomputes permissions, subtitle, state and initial
' focus. Failures set the abort flag, which is reported through MainForm.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Main.Screens.ProjectEfficiency.Editor

Namespace ProjectEfficiency.Editor

    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _SpawnParameters As SpawnParameters

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return Me._SpawnParameters
            End Get
            Set(ByVal value As SpawnParameters)
                Me._SpawnParameters = value
            End Set
        End Property

        ''' <summary>
        ''' With the default True, a successful save sets DialogResult OK instead of reloading the
        ''' screen; see BusinessLogic.MainSaveButton_Click.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True

        ''' <summary>
        ''' When True, a successful save clears IsInitialised and refreshes the screen, which
        ''' rebinds the controls.
        ''' </summary>
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Declared without a type, so it returns the dialog form as Object, and callers such as
        ''' KeyDown and GetNextControl use its members through late binding.
        ''' </summary>
        Friend ReadOnly Property Screen()
            Get
                Return Me.DialogForm
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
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
                Return CType(Me._fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares the focused control's name with the literal CancelButton.
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            With Me
                .IsInitialised = False

                .ClearAbortAndClose()

                .DialogWidth = 620
                .DialogHeight = 487

                .ScreenName = "ProjectEfficiency.Editor"
                .ScreenTitle = "Efficiency Hours"

                ' If the user's permission for the security group is AccessDenied, no screen parts
                ' are created and AccessDenied records both the technical and the user-facing
                ' reason.
                If WFSV.CurrentUser.SecurityContext.GetPermissionType("Project Efficiency Hours") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                    .AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Project Efficiency Hours"), "You do not have permission to access to this screen")

                Else

                    Try
                        ' Each part is created only if missing, so running Initialise again reuses
                        ' them and Controller does not attach its handlers twice. The order
                        ' matters because Controller subscribes BusinessLogic handlers to Fields
                        ' events, so both must already exist.
                        If Me._fields Is Nothing Then Me._fields = New Fields(Me)
                        If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                        If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                        If Me._controller Is Nothing Then Me._controller = New Controller(Me)
                        If Me._view Is Nothing Then Me._view = New View(Me)
                    Catch ex As TELRAREL.Common.Structures.ScreenDataException
                        .SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                    Catch ex As Exception
                        .SetAbortAndClose(ex)
                    Finally
                        If .IsAbortAndClose Then
                            MainForm.ScreenCriticalError(Me)
                        End If
                    End Try
                End If
            End With
        End Sub

        ''' <summary>
        ''' Applies the stored permissions to each field and its label, plus the save button; the
        ''' cancel button is set up by BusinessLogic.Main_RefreshControlPermissions.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .EfficiencyHoursTextBox.ControlPermissions.ApplyPermissionType()
                .EfficiencyHoursTextBox_Label.ControlPermissions.ApplyPermissionType()

                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()

                .OverrideEfficiencyHoursTextBox.ControlPermissions.ApplyPermissionType()
                .OverrideEfficiencyHoursTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ProjectComplexityNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProjectComplexityNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ProjectFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProjectFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .TeamRoleNameTextBox.ControlPermissions.ApplyPermissionType()
                .TeamRoleNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Cached screen data is cleared with event suppression on, and suppression is turned
            ' off again before Refresh.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False from Initialise here, so this Refresh always rebinds
            ' the controls; it is only set True at the end.
            Me.Refresh()
            ' Makes Enter press the save button.
            Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            Me.DataBinder.SetControlInitialValues()
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are rebound when the screen is not yet initialised, has unsaved edits,
                ' or SCREENDATA is invalid. Otherwise the existing values stay, and only
                ' permissions, subtitle, state and focus are refreshed.
                If Not Me.IsInitialised OrElse (_dataBinder.IsDirty OrElse Not SCREENDATA.IsValid) Then
                    Me._dataBinder.RefreshControls()
                End If
                Me.IsContentShowing = True
                Me._businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AllControls)
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle
                Me._businessLogic.RefreshState()
                Me.SelectInitialControl()
                If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike the BusinessLogic handlers, this shows the critical-error screen only
                ' when IsNotValidation is also True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return Me._view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' A configured InitialControl gets focus; otherwise focus goes to the first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Walks from currentControl in the given direction, recursing past controls with TabStop
        ''' off, and returns the first tab stop found, or Nothing when the form has no next control.
        ''' currentIndex counts steps and limit caps them: with the defaults, the 51st step returns
        ''' Nothing, so at most 50 lookups happen.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim ctl As Control = CType(Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
                If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
                    Return Me.GetNextControl(ctl, isForward, currentIndex, limit)
                Else
                    Return ctl
                End If
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Used by F7/F8: it moves to the next tab stop, searching nested containers and
            ' wrapping from the last control back to the first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop; if focus lands on a
            ' NonMaskedTextBox, its selection is reset.
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

End Namespace
