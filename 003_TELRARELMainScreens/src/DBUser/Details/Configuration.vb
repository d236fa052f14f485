' Runs the user-details screen. Initialise first checks the current user's permission for the
' "User Admin" group, then creates one fields object, data binder, business logic, controller and
' view, passing each this configuration. ShowScreen clears the cached screen and grid data, then
' calls Refresh. Refresh reloads the controls when needed, then refreshes grids and permissions
' for the selected tab. If either path fails, the base class's abort-and-close state is set and
' the main form is told of a critical error. The focus helpers move through the tab order of the
' content panel.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace DBUser.Details
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Variables "

        ''' <summary>
        ''' Created on the first Initialise. GetScreenView reads it, so Initialise must run before
        ''' the view is requested.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        ''' <summary>
        ''' Created with this configuration as its owner and kept only here.
        ''' </summary>
        Private _controller As Controller

#End Region

        ''' <summary>
        ''' Set by Initialise by casting the interface argument. That cast runs before the Try
        ''' block, so a bad cast is not turned into abort-and-close.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

#Region "Object References"

        ''' <summary>
        ''' Declared without a type, so it returns Object and callers reach ActiveControl and
        ''' GetNextControl by late binding. The panel is looked up again on every access.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
                ' _fields belongs to the base class. It is cast to this screen's Fields type and
                ' is only set once Initialise has created it.
                Return CType(_fields, Fields)
            End Get
        End Property

#End Region

#Region "Common Methods"

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares by control name only, so any active control named CancelButton counts.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "Initialise"

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' Resetting this makes the first Refresh reload every control. ShowScreen sets it back
            ' to True after the first refresh.
            IsInitialised = False
            ' Clears any earlier abort state so the Finally check below reflects only this run.
            ClearAbortAndClose()

            Me.ScreenName = "DBUser.Details"
            Me.ScreenTitle = "User Details"

            ' Leaves before any component is created, so a denied user never gets fields, binder,
            ' logic, controller or view.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("User Admin") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for User Admin Security Group",
                    $"You do not have permission to access to this screen",
                    NameOf(Initialise))
                Exit Sub
            End If

            Try
                ' Object Instantiation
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

                ' Additional Initialisation
                Fields.Tabs.SelectDefaultTab()

                ' View
                _view.Initialise()
            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on to the abort
                ' state. Any other exception passes Nothing for those.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\Configuration.vb", NameOf(Initialise))
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\Configuration.vb", NameOf(Initialise))
            Finally
                ' Runs whenever the abort flag is set, including when the view's own
                ' initialisation set it without throwing.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies each field's permission type to both the control and its label. It then does the
        ''' same for the delete button, and for each tab and its save button.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AlternativeLeaveApproverUIDComboBox.ControlPermissions.ApplyPermissionType()
                .AlternativeLeaveApproverUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .AssignedProjectCountTextBox.ControlPermissions.ApplyPermissionType()
                .AssignedProjectCountTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CAFNoTextBox.ControlPermissions.ApplyPermissionType()
                .CAFNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CCHReportNameTextBox.ControlPermissions.ApplyPermissionType()
                .CCHReportNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CoachUIDComboBox.ControlPermissions.ApplyPermissionType()
                .CoachUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CPANoTextBox.ControlPermissions.ApplyPermissionType()
                .CPANoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DisplayNameTextBox.ControlPermissions.ApplyPermissionType()
                .DisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EndDateDatePicker.ControlPermissions.ApplyPermissionType()
                .EndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .HasTwoFactorCheckBox.ControlPermissions.ApplyPermissionType()
                .HasTwoFactorCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsLeaveApproverCheckBox.ControlPermissions.ApplyPermissionType()
                .IsLeaveApproverCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsWorkingTodayOrTomorrowCheckBox.ControlPermissions.ApplyPermissionType()
                .IsWorkingTodayOrTomorrowCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .JobTitleIDComboBox.ControlPermissions.ApplyPermissionType()
                .JobTitleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .LeaveApproverUIDComboBox.ControlPermissions.ApplyPermissionType()
                .LeaveApproverUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NextWorkingDateTextBox.ControlPermissions.ApplyPermissionType()
                .NextWorkingDateTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PhoneNoTextBox.ControlPermissions.ApplyPermissionType()
                .PhoneNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PTINNoTextBox.ControlPermissions.ApplyPermissionType()
                .PTINNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
                .StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .UserGroupIDComboBox.ControlPermissions.ApplyPermissionType()
                .UserGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .UserInitialsTextBox.ControlPermissions.ApplyPermissionType()
                .UserInitialsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .UserNameTextBox.ControlPermissions.ApplyPermissionType()
                .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .UserRoleIDComboBox.ControlPermissions.ApplyPermissionType()
                .UserRoleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .WorkingHoursTextBox.ControlPermissions.ApplyPermissionType()
                .WorkingHoursTextBox_Label.ControlPermissions.ApplyPermissionType()
                .WorkPatternIDComboBox.ControlPermissions.ApplyPermissionType()
                .WorkPatternIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .DeleteButton.ControlPermissions.ApplyPermissionType()

                ' Tab "Main"
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                ' Tab "DBUserTeamRole"
                .DBUserTeamRoleTab.ControlPermissions.ApplyPermissionType()
                .DBUserTeamRoleSaveButton.ControlPermissions.ApplyPermissionType()

                ' Tab "TeamLeaveAllowance"
                .TeamLeaveAllowanceTab.ControlPermissions.ApplyPermissionType()
                .TeamLeaveAllowanceSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Drawing stays suspended through the clearing. The only ResumeDrawing call is near
            ' the end of Refresh's normal path.
            Fields.Tabs.SuspendDrawing()
            ' Events are off only while the caches and grids are emptied. They are back on before
            ' Refresh, so the reload raises them normally.
            IsSuppressEvents = True
            ' Clear Screen Data
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.AlternativeLeaveApproverUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.CoachUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.JobTitleIDComboBox_CACHEITEM = Nothing
            SCREENDATA.LeaveApproverUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.UserGroupIDComboBox_CACHEITEM = Nothing
            SCREENDATA.UserRoleIDComboBox_CACHEITEM = Nothing
            SCREENDATA.WorkPatternIDComboBox_CACHEITEM = Nothing
            DBUserTeamRoleGrid_DATA.CacheItem = Nothing
            DBUserTeamRoleGrid_DATA.TaxAuthorityID_CACHEITEM = Nothing
            DBUserTeamRoleGrid_DATA.TeamRoleID_CACHEITEM = Nothing
            DBUserTeamRoleGrid_DATA.MaxProjectComplexityID_CACHEITEM = Nothing
            Fields.DBUserTeamRoleGrid.Clear()
            TeamLeaveAllowanceGrid_DATA.CacheItem = Nothing
            Fields.TeamLeaveAllowanceGrid.Clear()
            IsSuppressEvents = False

            ' IsInitialised is still False here, so this Refresh always reloads the controls.
            ' Initial values are recorded after that, then the screen is marked initialised.
            Refresh()
            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try

                Fields.Tabs.SuspendDrawing()

                ' Populate Data
                If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    DataBinder.RefreshControls()
                End If

                ' Set just before the Select, so the IsContentShowing checks in the tab cases
                ' always pass.
                IsContentShowing = True
                ' The Main tab only refreshes permissions. The other two tabs reload their grid
                ' first and stop if that load set the abort flag.
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        BusinessLogic.Main_RefreshControlPermissions()


                    Case "DBUserTeamRole"
                        If IsContentShowing Then BusinessLogic.RefreshGrids_DBUserTeamRoleTab()
                        ' Exit Sub skips the permission refresh and everything after it, but the
                        ' Finally block still runs and can report the error.
                        If IsAbortAndClose Then Exit Sub
                        BusinessLogic.DBUserTeamRole_RefreshControlPermissions()

                    Case "TeamLeaveAllowance"
                        If IsContentShowing Then BusinessLogic.RefreshGrids_TeamLeaveAllowanceTab()
                        If IsAbortAndClose Then Exit Sub
                        BusinessLogic.TeamLeaveAllowance_RefreshControlPermissions()

                End Select

                ' Subtitle, state, focus and tab count are updated after the tab-specific work, so
                ' they see the refreshed data.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
                BusinessLogic.RefreshState()
                SelectInitialControl()
                BusinessLogic.ApplyTabCount()
                ' The main menu is rebuilt only when RENNONOR asks for a count refresh.
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' Reached only when no exception or abort exit came earlier.
                Fields.Tabs.ResumeDrawing()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\Configuration.vb", NameOf(Refresh))
                Exit Sub
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\Configuration.vb", NameOf(Refresh))
                Exit Sub
            Finally
                ' Error handling here also needs IsNotValidation. It clears the dirty flag and
                ' refreshes Main-tab permissions before reporting the critical error.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions()

                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            BusinessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' These null checks make navigation do nothing when it is called before Initialise has
            ' created the fields.
            If Fields IsNot Nothing Then
                If Fields.Tabs IsNot Nothing Then
                    Fields.Tabs.SelectNext()
                End If
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing Then
                If Fields.Tabs IsNot Nothing Then
                    Fields.Tabs.SelectPrevious()
                End If
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Uses the base class's InitialControl when one is set. Otherwise it falls back to the
            ' first tab-stop control in the panel.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Recursively skips controls whose TabStop is False. Each call adds one to currentIndex,
        ''' so with the default limit of 50 the 51st call returns Nothing. At most 50 panel lookups
        ''' happen. It also returns Nothing when the panel has no next control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' wrap is True, so moving past the last tab stop goes back to the first one.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the panel itself selects its first tab-stop control. A
            ' NonMaskedTextBox that gets focus this way then has its selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class
End Namespace
