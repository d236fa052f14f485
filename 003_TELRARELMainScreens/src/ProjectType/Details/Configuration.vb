' Builds and drives the Project Type Details screen. Initialise checks the user's permission and
' then creates the Fields, DataBinder, BusinessLogic, Controller and View helpers, each handed
' this Configuration so that they share its state. ShowScreen clears cached screen and grid data
' with events suppressed, then calls Refresh and sets initial control values before marking the
' screen initialised. Refresh reloads controls only when needed and refreshes the Main tab's grids
' and permissions. Any failure is routed to SetAbortAndClose and then to the main form's
' critical-error handler.
Imports TELRAREL.Main.Constants
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Spawning

Namespace ProjectType.Details

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Helpers are created in Initialise and each receives this Configuration; the Controller, for
    ''' instance, reaches Fields and BusinessLogic through the Friend properties below.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ' this is different to Projects. We don't want to use an IPK parameter. We want the SpawnParameters
    Public Property SpawnParameters As SpawnParameters

#Region "Control Level Properties"
    ''' <summary>
    ''' Looks up the content panel inside the screen window. The result is typed Object, so calls on
    ''' it such as ActiveControl and SelectNextControl are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)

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

#End Region

#Region "Screen Level Properties"
    ''' <summary>
    ''' Compares the focused control's Name with "CancelButton", so any control carrying that name
    ''' counts as the cancel button.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = ("CancelButton")
        End Get
    End Property
#End Region

    ''' <summary>
    ''' SpawnParameters are stored before the permission check, so they are kept even when access is
    ''' denied. Resetting IsInitialised makes the next Refresh reload controls.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        IsInitialised = False

        ClearAbortAndClose()

        ScreenName = "ProjectType.Details"
        ScreenTitle = "Project Type Details"

        ' On denial the method exits before the Try, so no helper is created on a first call and
        ' the Finally block does not run; SelectNext and SelectPrevious guard against Fields being
        ' Nothing.
        If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Project Data Admin", False) = PermissionType.AccessDenied Then

            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Project Data Admin"),
                          "You do not have permission to access to this screen", NameOf(Initialise))

            Exit Sub

        End If

        Try

            ' Each helper is created only if absent, so calling Initialise again reuses the same
            ' instances and the Controller does not attach its handlers a second time.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            ' The Controller must come after Fields and BusinessLogic because its constructor
            ' wires Fields' events to BusinessLogic handlers.
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()


        Catch screenDataException As ScreenDataException

            ' A ScreenDataException passes its message, parameter text and user message; the
            ' general catch below passes only the exception.
            SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText,
                          screenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectType\ProjectType.Details\Configuration.vb", NameOf(Initialise))

        Catch ex As Exception

            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectType\ProjectType.Details\Configuration.vb", NameOf(Initialise))

        Finally

            ' Runs after either catch; an abort flagged during setup is reported to the main form.
            If IsAbortAndClose Then

                MainForm.ScreenCriticalError(Me)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Applies each control's permission settings, with each label handled alongside its input. A
    ''' control added to Fields is not covered unless it is listed here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .DefaultDueDayTextBox.ControlPermissions.ApplyPermissionType()
            .DefaultDueDayTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DefaultDueMonthIDComboBox.ControlPermissions.ApplyPermissionType()
            .DefaultDueMonthIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .DefaultDueYearOffsetTextBox.ControlPermissions.ApplyPermissionType()
            .DefaultDueYearOffsetTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DefaultFilingMethodIDComboBox.ControlPermissions.ApplyPermissionType()
            .DefaultFilingMethodIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .HasParentProjectCheckBox.ControlPermissions.ApplyPermissionType()
            .HasParentProjectCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsMultiYearCheckBox.ControlPermissions.ApplyPermissionType()
            .IsMultiYearCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .ProjectTypeCodeTextBox.ControlPermissions.ApplyPermissionType()
            .ProjectTypeCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProjectTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProjectTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxAuthorityIDComboBox.ControlPermissions.ApplyPermissionType()
            .TaxAuthorityIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .DeleteButton.ControlPermissions.ApplyPermissionType()

            .MainTab.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    ''' <summary>
    ''' The caches and both grids are cleared while IsSuppressEvents is True, and the flag is
    ''' cleared again before Refresh runs.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        Settings.WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing

        SCREENDATA.DefaultDueMonthIDComboBox_CACHEITEM = Nothing
        SCREENDATA.DefaultFilingMethodIDComboBox_CACHEITEM = Nothing

        SCREENDATA.TaxAuthorityIDComboBox_CACHEITEM = Nothing

        ProjectTypeEfficiencyGrid_DATA.CacheItem = Nothing
        ProjectTypeEfficiencyGrid_DATA.ProjectComplexityID_CACHEITEM = Nothing
        ProjectTypeEfficiencyGrid_DATA.TeamRoleID_CACHEITEM = Nothing

        Fields.ProjectTypeEfficiencyGrid.Clear()

        ProjectTypeExtensionTypeGrid_DATA.CacheItem = Nothing
        ProjectTypeExtensionTypeGrid_DATA.ExtensionTypeID_CACHEITEM = Nothing

        Fields.ProjectTypeExtensionTypeGrid.Clear()

        Settings.WFSV.IsSuppressEvents = False

        ' After Initialise, IsInitialised is still False here, so Refresh does not skip its
        ' control reload; SetControlInitialValues then runs on the reloaded controls.
        Me.Refresh()

        Me.DataBinder.SetControlInitialValues()

        ' Set only after the first refresh. From then on, Refresh reloads controls only when the
        ' binder is dirty or SCREENDATA is invalid.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            ' For example, with IsInitialised True, IsDirty False and IsValid True the reload is
            ' skipped; if any one of the three changes, RefreshControls runs.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

                _dataBinder.RefreshControls()

            End If

            IsContentShowing = True

            ' Only the "Main" tab has work here; any other selected tab goes straight to
            ' RefreshState.
            Select Case Me.Fields.Tabs.SelectedTab

                Case ("Main")

                    If IsContentShowing Then

                        _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                    End If

                    ' The grid refresh can flag an abort, so permissions are not recomputed. Exit
                    ' Sub still runs the Finally block.
                    If IsAbortAndClose Then

                        Exit Sub

                    End If

                    _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Retrieval, Nothing)

            End Select

            _businessLogic.RefreshState()

            SelectInitialControl()

            ' Menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
            If RENNONOR.IsRefreshMenuCount Then

                MainForm.RefreshMenuItems()

            End If

            Fields.Tabs.ResumeDrawing()

        Catch screenDataException As ScreenDataException

            SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText,
                          screenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectType\ProjectType.Details\Configuration.vb", NameOf(Refresh))

        Catch ex As Exception

            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectType\ProjectType.Details\Configuration.vb", NameOf(Refresh))

        Finally

            ' When aborting and IsNotValidation holds, the dirty flag is cleared and permissions
            ' are recomputed for retrieval before the main form is told of the error.
            If IsAbortAndClose AndAlso IsNotValidation Then

                Me.DataBinder.IsDirty = False
                Me.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Retrieval, Nothing)

                MainForm.ScreenCriticalError(Me)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Delegates layout construction to the View created in Initialise.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

    End Sub

    Public Overrides Sub SelectPrevious()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()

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
    ''' Walks the panel's tab order recursively, skipping controls whose TabStop is False. Each step
    ''' raises currentIndex; with the default limit of 50, a search starting at 0 returns Nothing on
    ''' the 51st step. Recursive steps pass True, so after the first step the search continues
    ''' forward.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control

        currentIndex = currentIndex + 1

        If currentIndex > limit Then Return Nothing

        Dim control As Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If control IsNot Nothing AndAlso Not control.TabStop Then Return GetNextControl(control, True, currentIndex, limit)

        Return control

    End Function

    ''' <summary>
    ''' Moves focus to the next or previous tab stop, descending into nested containers and wrapping
    ''' at either end.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)

        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    ''' <summary>
    ''' Starting from the panel itself selects its first tab stop. A NonMaskedTextBox landed on has
    ''' its selection reset.
    ''' </summary>
    Friend Sub SelectFirstControl()

        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then

            DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

        End If

    End Sub

End Class

''' <summary>
''' An immutable pair of Add and Edit flags, set only through the constructor.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Sub New(Add As Boolean, Edit As Boolean)

        Me.Add = Add
        Me.Edit = Edit

    End Sub

End Structure

End Namespace
