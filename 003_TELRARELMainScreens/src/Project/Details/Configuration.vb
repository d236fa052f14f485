' Drives the project details screen: it creates the screen's collaborators, checks access, loads
' data into the controls and manages focus. Initialise must run first, because ShowScreen, Refresh
' and the focus helpers use Fields, _dataBinder and _businessLogic, which only Initialise creates.
' ShowScreen empties each data cache and grid while events are suppressed, then calls Refresh.
' Refresh reloads controls when needed, updates only the selected tab's grids and permissions, and
' then sets the header, state, focus, tab counts and traffic light. Failures in Initialise or
' Refresh set the abort flag, and a Finally block then reports a critical error to MainForm.
Namespace Project.Details
''' <summary>Configuration class encapsulates the configuration of the screen. It contains the fields, which contain the control objects, and initialises those objects, as well as events for all the controls. It also contains properties for accessing the active record id of the record details being shown.</summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>Holds a object of the view class which will create the layout of the screen.</summary>
    Dim _view As View

    ''' <summary>Holds a object of the data binder class which will complete the mapping between the control fields and the data.</summary>
    Dim _dataBinder As DataBinder

    ''' <summary>Holds a object of the business logic class which will handle event code for the screen.</summary>
    Dim _businessLogic As BusinessLogic

    ''' <summary>Holds a object of the controller class of the screen.</summary>
    Dim _controller As Controller


    ''' <summary>A property that holds a record id of for the screen and will be used to get data required for the screen.</summary>
    Public Property SpawnParameters As SpawnParameters


    ''' <summary>A shortcut property that returns access to the screen object.</summary>
    Friend ReadOnly Property Screen()
        Get
            ' The property has no As clause, so it is typed Object and calls such as
            ' Screen.ActiveControl are late bound. It returns the content panel, which is looked
            ' up by its constant id on every access.
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property


    ''' <summary>A shortcut property that returns access to the BusinessLogic of the screen.</summary>
    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return Me._businessLogic
        End Get
    End Property

    ''' <summary>A shortcut property that returns access to the DataBinder of the screen.</summary>
    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return Me._dataBinder
        End Get
    End Property


    ''' <summary>
    ''' Casts the base-class _fields to this screen's Fields type. It returns Nothing until
    ''' Initialise has created _fields, which is why SelectNext and SelectPrevious test it first.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property


    ''' <summary>Property returns whether the active control of the screen is the cancel button.</summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Needs a control on the content panel to be active, since Name is read straight from
            ' ActiveControl. A rename of the cancel control must match the literal "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property


    ''' <summary>Initialisation Method to be used if content of class requires to be refreshed.</summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        ' The parameters are stored before the permission check, so they are kept even when access
        ' is then denied.
        Me.SpawnParameters = spawnParameters
        ' Marking the screen uninitialised makes the next Refresh reload controls without
        ' conditions. ShowScreen sets the flag back to True only after its own Refresh.
        IsInitialised = False
        ' Clears any abort left by an earlier run, so the Finally check below reacts only to
        ' failures in this call.
        ClearAbortAndClose()
        ScreenName = "Project.Details"
        ScreenTitle = "Project Details"

        ' The access check runs before the Try block. A denied user returns with no collaborators
        ' created and without reaching the Finally error report.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Projects", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Projects"), "You do not have permission to access to this screen", "Initialise")
            Return
        End If

        Try
            ' Each collaborator is created once and kept across later Initialise calls, so a
            ' refresh with new spawn parameters reuses the same objects.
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

            ' The default tab is chosen before the view initialises, so the view starts from a
            ' known selected tab.
            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch eScr As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(eScr, eScr.Message, eScr.ParameterText, eScr.UserErrorMessage)

        Catch e As Exception
            SetAbortAndClose(e)

        Finally

            ' Either Catch block sets the abort flag, so any exception inside the Try ends with
            ' MainForm being told of a critical error for this screen.
            If IsAbortAndClose Then

                MainForm.ScreenCriticalError(Me)

            End If

        End Try
    End Sub


    ''' <summary>Allow controls to inherit control permissions from this screen</summary>
    Public Overrides Sub ApplyInitialPermissions()
        ' Each control, its label and the selector button applies its own permission type, one
        ' call at a time. A control added to Fields gets no permissions until a line for it is
        ' added here.
        With Fields
            .AssignedToTeamRoleNameTextBox.ControlPermissions.ApplyPermissionType()
            .AssignedToTeamRoleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssignedToWorkflowStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .AssignedToWorkflowStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CCHFormIDTextBox.ControlPermissions.ApplyPermissionType()
            .CCHFormIDTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientRefTextBox.ControlPermissions.ApplyPermissionType()
            .ClientRefTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CompositeDueDateTextBox.ControlPermissions.ApplyPermissionType()
            .CompositeDueDateTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CurrentCountryNameTextBox.ControlPermissions.ApplyPermissionType()
            .CurrentCountryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FilingMethodNameTextBox.ControlPermissions.ApplyPermissionType()
            .FilingMethodNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FormQtyTextBox.ControlPermissions.ApplyPermissionType()
            .FormQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InHouseDaysTextBox.ControlPermissions.ApplyPermissionType()
            .InHouseDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InHouseKPIDaysTextBox.ControlPermissions.ApplyPermissionType()
            .InHouseKPIDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InHouseKPIStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .InHouseKPIStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsUrgentCheckBox.ControlPermissions.ApplyPermissionType()
            .IsUrgentCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .KPIDeliveryDateTextBox.ControlPermissions.ApplyPermissionType()
            .KPIDeliveryDateTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OfficeNameTextBox.ControlPermissions.ApplyPermissionType()
            .OfficeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OriginalDueDateTextBox.ControlPermissions.ApplyPermissionType()
            .OriginalDueDateTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ParentProjectShortNameTextBox.ControlPermissions.ApplyPermissionType()
            .ParentProjectShortNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProjectComplexityNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProjectComplexityNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProjectComplexityNotesTextBox.ControlPermissions.ApplyPermissionType()
            .ProjectComplexityNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProjectNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProjectNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProjectStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProjectStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProjectTypeFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProjectTypeFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RoleKPIDaysTextBox.ControlPermissions.ApplyPermissionType()
            .RoleKPIDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RoleKPIStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .RoleKPIStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxAuthorityNameTextBox.ControlPermissions.ApplyPermissionType()
            .TaxAuthorityNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxYearTextTextBox.ControlPermissions.ApplyPermissionType()
            .TaxYearTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TeamRoleDaysTextBox.ControlPermissions.ApplyPermissionType()
            .TeamRoleDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
            .WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .WorkflowTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssignedToUIDSelector.ControlPermissions.ApplyPermissionType()
            .AssignedToUIDSelector_Label.ControlPermissions.ApplyPermissionType()
            .AssignedToUIDSelector_Button.ControlPermissions.ApplyPermissionType()
            .EditProjectButton.ControlPermissions.ApplyPermissionType()
            .AddProjectActionButton.ControlPermissions.ApplyPermissionType()
            .AddTimesheetButton.ControlPermissions.ApplyPermissionType()
            .AddProjectButton.ControlPermissions.ApplyPermissionType()
            .ViewTaxReturnButton.ControlPermissions.ApplyPermissionType()
            .EditLegacyProjectButton.ControlPermissions.ApplyPermissionType()
            .DeleteProjectButton.ControlPermissions.ApplyPermissionType()
            .Main_EditParentProjectButton.ControlPermissions.ApplyPermissionType()
            .Main_EditClientButton.ControlPermissions.ApplyPermissionType()
            .ClientExtensionType_AddClientExtensionTypeButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .ProjectActionTab.ControlPermissions.ApplyPermissionType()
            .ProjectActionSaveButton.ControlPermissions.ApplyPermissionType()
            .ClientExtensionTypeTab.ControlPermissions.ApplyPermissionType()
            .Project_RelatedTab.ControlPermissions.ApplyPermissionType()
            .Project_ChildTab.ControlPermissions.ApplyPermissionType()
            .ProjectQualityTab.ControlPermissions.ApplyPermissionType()
            .LegacyProjectTab.ControlPermissions.ApplyPermissionType()
        End With

    End Sub


    ''' <summary>Shows the screen with initial values if screen is completely different.</summary>
    Public Overrides Sub ShowScreen()

        ' Drawing stays suspended while caches and grids are cleared. On a successful pass, the
        ' ResumeDrawing near the end of Refresh restarts it.
        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed so that clearing the grids does not fire handlers against
        ' half-reset data. They are switched back on before Refresh, so refresh-driven events
        ' still run.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True


        ' Each data cache is set to Nothing and its grid cleared as a pair, so no rows from the
        ' record shown before remain.
        Screens.Project.Details.SCREENDATA.CacheItem = Nothing
        Screens.Project.Details.ProjectActionGrid_DATA.CacheItem = Nothing
        Me.Fields.ProjectActionGrid.Clear()
        Screens.Project.Details.ClientExtensionTypeGrid_DATA.CacheItem = Nothing
        Me.Fields.ClientExtensionTypeGrid.Clear()
        Screens.Project.Details.Project_RelatedGrid_DATA.CacheItem = Nothing
        Me.Fields.Project_RelatedGrid.Clear()
        Screens.Project.Details.Project_ChildGrid_DATA.CacheItem = Nothing
        Me.Fields.Project_ChildGrid.Clear()
        Screens.Project.Details.ProjectQualityGrid_DATA.CacheItem = Nothing
        Me.Fields.ProjectQualityGrid.Clear()
        Screens.Project.Details.LegacyProjectGrid_DATA.CacheItem = Nothing
        Me.Fields.LegacyProjectGrid.Clear()
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this Refresh always calls RefreshControls. Initial
        ' control values are applied after that reload, and only then is the screen marked
        ' initialised.
        Refresh()

        DataBinder.SetControlInitialValues()

        IsInitialised = True

    End Sub


    ''' <summary>Refresh method, contains interaction between other classes that already have been initialised to prepare the screen for being shown the user.</summary>
    Public Overrides Sub Refresh()

        Try
            Fields.Tabs.SuspendDrawing()


            ' Controls are reloaded on the first show, when the binder holds unsaved changes, or
            ' when SCREENDATA is not valid. In any other case the values already bound are kept.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()

            End If

            IsContentShowing = True

            ' Only the selected tab is refreshed. Main and ProjectAction refresh their control
            ' permissions, and every tab except Main reloads its grids. A tab name not listed here
            ' updates nothing tab-specific.
            Select Case Fields.Tabs.SelectedTab
                Case "Main"

                    _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AsyncRefresh)

                Case "ProjectAction"

                    If IsContentShowing Then

                        _businessLogic.RefreshGrids_ProjectActionTab()

                    End If

                    ' A grid refresh can set the abort flag. Exit Sub then skips the remaining
                    ' steps, but the Finally block still runs and reports the error.
                    If IsAbortAndClose Then

                        Exit Sub

                    End If

                    _businessLogic.ProjectAction_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AsyncRefresh)

                Case "ClientExtensionType"

                    If IsContentShowing Then

                        _businessLogic.RefreshGrids_ClientExtensionTypeTab()

                    End If

                    ' Same early exit as on the ProjectAction tab, but this tab has no permission
                    ' refresh afterwards.
                    If IsAbortAndClose Then

                        Exit Sub

                    End If


                Case "Project_Related"

                    If IsContentShowing Then

                        _businessLogic.RefreshGrids_Project_RelatedTab()

                    End If

                    If IsAbortAndClose Then

                        Exit Sub

                    End If


                Case "Project_Child"

                    If IsContentShowing Then

                        _businessLogic.RefreshGrids_Project_ChildTab()

                    End If

                    If IsAbortAndClose Then

                        Exit Sub

                    End If


                Case "ProjectQuality"

                    If IsContentShowing Then

                        _businessLogic.RefreshGrids_ProjectQualityTab()

                    End If

                    If IsAbortAndClose Then

                        Exit Sub

                    End If


                Case "LegacyProject"

                    If IsContentShowing Then

                        _businessLogic.RefreshGrids_LegacyProjectTab()

                    End If

                    If IsAbortAndClose Then

                        Exit Sub

                    End If


            End Select


            ' The subtitle is set after the controls are refreshed, so it reflects the reloaded
            ' data.
            Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle

            ' State, focus, tab counts and the traffic light are applied after the tab refresh, so
            ' they work from the refreshed grids and controls.
            _businessLogic.RefreshState()

            ' INITIAL CONTROL
            SelectInitialControl()

            _businessLogic.ApplyTabCount()

            ' TRAFFIC LIGHT

            _businessLogic.ApplyTrafficLight()


            ' The main menu items are rebuilt only when the shared helper flag asks for refreshed
            ' counts.
            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()

            End If


            ' Drawing resumes only on a pass that reaches this line. An early exit or an exception
            ' skips it.
            Fields.Tabs.ResumeDrawing()


        Catch eScr As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(eScr, eScr.Message, eScr.ParameterText, eScr.UserErrorMessage)


        Catch e As Exception
            SetAbortAndClose(e)

        Finally

            ' Error handling runs only when an abort happened and IsNotValidation holds. The dirty
            ' flag is cleared and the Main permissions are refreshed before MainForm is told.
            If IsAbortAndClose AndAlso IsNotValidation Then

                ' With IsDirty cleared, a later Refresh reloads controls only if the screen is
                ' uninitialised or SCREENDATA is invalid.
                _dataBinder.IsDirty = False

                BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AsyncRefresh)

                MainForm.ScreenCriticalError(Me)

            End If

        End Try
    End Sub


    ''' <summary>Return the control which represents the content of the screen.</summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' The layout panel comes from the view created in Initialise, so this needs Initialise to
        ' have run.
        Return _view.CreateScreen

    End Function


    ''' <summary>KeyDown event is used to capture special keystrokes and perform actions accordingly.</summary>
    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

        ' Key handling is passed to the business logic, which decides what each special keystroke
        ' does.
        _businessLogic.KeyDown(key)

    End Sub


    ''' <summary>Initial method to setting focus when TAB key is pressed in a RalnoRo.WinForms.System.UserControl.</summary>
    Public Overrides Sub SelectNext()

        ' Fields is Nothing before Initialise and after an access-denied return, so tab navigation
        ' does nothing in those cases instead of failing.
        If Fields IsNot Nothing Then

            If Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If

        End If

    End Sub


    ''' <summary>Initial method to setting focus when SHIFT-TAB key is pressed in a RalnoRo.WinForms.System.UserControl.</summary>
    Public Overrides Sub SelectPrevious()

        If Fields IsNot Nothing Then

            If Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End If

    End Sub


    ''' <summary>Selects the Tab within a tab panel, first respecting the first control in that tab panel, otherwise shifting focus to the first control specified.</summary>
    Public Overrides Sub SelectInitialControl()

        ' A preset InitialControl gets focus and selection. Without one, focus goes to the first
        ' tab stop on the content panel.
        If InitialControl IsNot Nothing Then

            InitialControl.Focus()
            InitialControl.Select()

        Else

            SelectFirstControl()

        End If

    End Sub


    ''' <summary>
    ''' Returns the next control in tab order, passing over controls whose TabStop is False by
    ''' calling itself again. currentIndex counts the steps, and once it goes past limit (50 by
    ''' default) the result is Nothing, which stops runaway recursion. Example: going forward from
    ''' A, if B has TabStop False and C has TabStop True, the first call gets B with index 1, the
    ''' second gets C with index 2, and C is returned. A Nothing from the panel is returned as is.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)


        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
        End If

        Return nextControl

    End Function

    ''' <summary>Sets focus to the next control within this UC.</summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

        ' Only tab-stop controls are chosen, and nested children count. Wrap makes a move past the
        ' last control go back to the first one.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the panel itself selects its first tab-stop descendant, searching into
        ' nested children.
        Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' When the control that receives focus is a NonMaskedTextBox, ResetSelection is called on
        ' it after selection.
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

        End If

    End Sub


End Class


End Namespace
