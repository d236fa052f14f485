' Sets up and runs the Project Action editor dialog. Initialise checks the user's permission on
' the "Projects" security group, then builds the screen's collaborators, each given this
' configuration so they can reach one another through its properties. ShowScreen clears cached
' screen data, refreshes, makes Save the dialog's accept button, and only then marks the screen
' initialised. Refresh reloads controls when needed, reapplies permissions and state, and sends
' failures through SetAbortAndClose to the main form's critical-error handler. The remaining
' helpers move focus through the dialog's tab order.
Namespace ProjectAction.Editor

    '''<inheritdoc/>
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration
        '<exclude/>
        Private _view As View
        '<exclude/>
        Private _dataBinder As DataBinder
        '<exclude/>
        Private _businessLogic As BusinessLogic
        '<exclude/>
        Private _controller As Controller
        '<exclude/>
        Private _customMethods As CustomMethods

        '<exclude/>
        Public Property SpawnParameters As SpawnParameters
        '<exclude/>
        Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

        '<exclude/>
        Friend Property IsCloseOnSave As Boolean = True '----- If true, form will close after saving
        '<exclude/> - '----- If true, values on form will be cleared after saving (useful for batch data entry)
        Friend Property IsResetOnSave As Boolean = False

#Region "Code Library"

#Region "Public Methods"

#Region "Member Functions"

        ''' <inheritdoc/>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' Stored before the permission check, so the parameters are kept even when access is
            ' denied and the method exits early.
            Me.SpawnParameters = spawnParameters

            ' While this flag is False, the first Refresh reloads every control whatever the dirty
            ' or validity state; ShowScreen sets it back to True after that refresh.
            MyBase.IsInitialised = False
            ' Clears any abort request left from an earlier run, because the Finally block below
            ' decides what to do from IsAbortAndClose.
            ClearAbortAndClose()

            MyBase.DialogWidth = 620
            MyBase.DialogHeight = 516
            MyBase.ScreenName = "ProjectAction.Editor"
            MyBase.ScreenTitle = "Project Action"

            'Check Screen Permissions, if Denied, show Permission Denied Panel
            Dim screenGroupName As String = "Projects"
            Dim ss As RalnoRo.WinForms.Security.SecurityContext = RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext
            ' Only AccessDenied stops the screen here; any other permission type falls through to
            ' building the collaborators.
            Dim st As RalnoRo.WinForms.Security.PermissionType = ss.GetPermissionType(screenGroupName, False)
            If st = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(  'If Permission Denied, show Permission Denied Panel and exit from the form
                 String.Format("User has Access Denied permission for {0} Security Group", screenGroupName),
                 "You do not have permission to access to this screen")
                ' Leaves before the Try, so no collaborators are created and the Finally block
                ' below does not run.
                Exit Sub 'If Permission Denied, show Permission Denied Panel and exit from the form
            End If

            Try
                ' Each collaborator is created only when absent, so a repeated Initialise reuses
                ' the existing instances. The order matters: the Controller constructor attaches
                ' Fields events to BusinessLogic methods, so both must exist before it runs.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Runs only after every collaborator exists, so custom initialisation can use any
                ' of them through this configuration.
                _customMethods.Initialise()

            Catch e As TELRAREL.Common.Structures.ScreenDataException
                ' A ScreenDataException passes on its parameter text and its user-facing message;
                ' any other exception is passed on as it is.
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs after either catch block, so a failure during construction or custom
                ' initialisation is reported to the main form as a critical screen error.
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(DirectCast(Me, RalnoRo.WinForms.Base.Configuration))
                End If
            End Try
        End Sub

        '<exclude/>
        Public Overrides Sub ApplyInitialPermissions()
            ' Applies the permission type of each listed control, including the labels, the
            ' selector's button and the Save button. A control added to Fields needs its own line
            ' here to receive its permissions.
            With Fields
                .IsOverrideAddedByCheckBox.ControlPermissions.ApplyPermissionType()
                .IsOverrideAddedByCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .OverrideAddedByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .OverrideAddedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .OverrideAddedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .OverrideAddedDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .ProjectComplexityNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProjectComplexityNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .WorkflowActionIDComboBox.ControlPermissions.ApplyPermissionType()
                .WorkflowActionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .WorkflowStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .WorkflowStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .WorkflowTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssignToTeamRoleNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssignToTeamRoleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssignToUIDSelector.ControlPermissions.ApplyPermissionType()
                .AssignToUIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .AssignToUIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .AssignToWorkflowStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssignToWorkflowStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <inheritdoc/>
        Public Overrides Sub ShowScreen()
            ' The global suppress flag is raised only around the reset of the cached items and
            ' lowered again before Refresh, so the refresh and the initial values run with events
            ' enabled.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.OverrideAddedByUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.WorkflowActionIDComboBox_CACHEITEM = Nothing
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' IsInitialised is still False at this point, so this Refresh always reloads the
            ' controls.
            Me.Refresh() 'No caller implied full Refresh of screen

            ' Pressing Enter in the dialog then triggers the Save button.
            DirectCast(DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            ' Initial values are set after the reload, and the screen is marked initialised only
            ' after that.
            Me.DataBinder.SetControlInitialValues()
            MyBase.IsInitialised = True

        End Sub

        ''' <inheritdoc/>
        Public Overrides Sub Refresh()
            Try

                ' Controls are reloaded when any of three things is true: the screen is not yet
                ' initialised, the binder is dirty, or the screen data is invalid. For example, a
                ' later Refresh on an initialised, clean and valid screen skips the reload and
                ' only updates permissions, subtitle, state and focus.
                If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _
                        _dataBinder.RefreshControls()
                MyBase.IsContentShowing = True

                Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Navigation)
                Me.Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                BusinessLogic.RefreshState()
                SelectInitialControl()

                ' The menu is rebuilt only when the shared helper flag asks for it.
                If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

            Catch e As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, this also requires IsNotValidation, so an abort set during
                ' validation is not reported as a critical screen error.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(DirectCast(Me, RalnoRo.WinForms.Base.Configuration))
                End If
            End Try

        End Sub

        ''' <inheritdoc/>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Delegates layout to the View built in Initialise.
            Return _view.CreateScreen
        End Function

        ''' <inheritdoc/>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            Me.BusinessLogic.KeyDown(key)
        End Sub

#End Region

#End Region

#Region "Protected Methods"

#Region "Member Functions"

        ''' <inheritdoc/>
        Public Overrides Sub SelectInitialControl()
            ' A preset InitialControl takes priority; otherwise focus goes to the first tab stop
            ' of the dialog.
            If Not MyBase.InitialControl Is Nothing Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub
#End Region

#End Region

#Region "Internal Methods"

#Region "Member Functions"

        '<exclude/>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' The counter is incremented before it is tested. With the default limit of 50 and a
            ' start of 0, the 50th call still searches and the 51st returns Nothing. When the form
            ' has no next control, the function ends without a Return and gives Nothing. Recursion
            ' past a control that is not a tab stop always steps forward.
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If Not nextControl Is Nothing Then
                If Not nextControl.TabStop Then
                    Return GetNextControl(nextControl, True, currentIndex, limit)
                Else
                    Return nextControl
                End If
            End If
        End Function

        '<exclude/>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Only tab stops are considered, nested containers are searched, and the search wraps
            ' from the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        '<exclude/>
        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects the first tab stop anywhere in the dialog. A
            ' NonMaskedTextBox that receives focus then has its text selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

#Region "Member Properties"

        '<exclude/>
        Friend ReadOnly Property Screen As Object
            Get
                ' Typed as Object, so calls made through Screen are late-bound at run time.
                Return MyBase.DialogForm
            End Get
        End Property

        '<exclude/>
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        '<exclude/>
        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        '<exclude/>
        Friend ReadOnly Property Fields() As Fields
            Get
                ' The shared field holder is cast to this screen's own Fields type.
                Return DirectCast(_fields, Fields)
            End Get
        End Property


        '<exclude/>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' The control is identified by its name, so renaming the cancel control changes
                ' this result.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        '<exclude/>
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
#End Region

#End Region

#End Region

    End Class

End Namespace
