Imports RalnoRo.DSHelpersShared.Tables
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Main.Constants
Imports TELRAREL.Main.Types
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.UserControls
Imports RalnoRo.WinForms.Layout.Panels

Namespace Timesheet.Editor

    ''' <summary>
    ''' Owns the view, data binder, business logic and controller for the timesheet editor dialog,
    ''' creates them on Initialise and drives refresh and focus for the screen.
    ''' </summary>
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#Region "Public Methods"

        ''' <summary>
        ''' IsInitialised is left False here and only set True at the end of ShowScreen, so a
        ''' Refresh run before ShowScreen always rebinds the controls.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            Me.IsInitialised = False

            'Clear the abort and close on initialise
            ClearAbortAndClose()

            'Initialise the dialog box
            DialogWidth = 620
            DialogHeight = 429
            ScreenName = "Timesheet.Editor"             'Screen Name is used in Screen Titles. Backtracing and Logging
            ScreenTitle = "Timesheet"

            'Check Permissions
            If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Timesheets", False) = PermissionType.AccessDenied Then
                ' The method returns before the Try, so on a first call a denied user never gets
                ' Fields, DataBinder, BusinessLogic, Controller or View created.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Timesheets"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                'The Fields object will contain all of the Fields for Controls used on this screen
                'If _Fields Is Nothing creates a new object
                If Fields Is Nothing Then _Fields = New Fields(Me)

                ' Each part is only created when Nothing, so calling Initialise again keeps the
                ' existing objects and whatever state they hold.
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                ' Controller must come after Fields and BusinessLogic because its constructor
                ' reads both to attach event handlers.
                If _controller Is Nothing Then _controller = New Controller(Me)

                'In this object is the layout of the Screen
                If _view Is Nothing Then _view = New View(Me)

            Catch e As ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' ClearAbortAndClose ran at the start, so only a failure inside this Try raises
                ' the critical error here.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

            'DO NOT SET THE INITIALISE GLOBAL VARIABLE HERE
            'The form has not been drawn and all event handlers are not yet activated
            'In the Show screen after the screen has been drawn and the event handlers have been enabled

        End Sub

        ''' <summary>
        ''' Each input control and its label apply permissions separately. The cancel button is not
        ''' in this list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .ClientIDSelector.ControlPermissions.ApplyPermissionType
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType
                .CostCentreIDComboBox.ControlPermissions.ApplyPermissionType
                .CostCentreIDComboBox_Label.ControlPermissions.ApplyPermissionType
                .TeamMemberUIDComboBox.ControlPermissions.ApplyPermissionType
                .TeamMemberUIDComboBox_Label.ControlPermissions.ApplyPermissionType
                .TimesheetDateDatePicker.ControlPermissions.ApplyPermissionType
                .TimesheetDateDatePicker_Label.ControlPermissions.ApplyPermissionType
                .TimesheetHoursTextBox.ControlPermissions.ApplyPermissionType
                .TimesheetHoursTextBox_Label.ControlPermissions.ApplyPermissionType
                .TimesheetSubTypeIDComboBox.ControlPermissions.ApplyPermissionType
                .TimesheetSubTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType
                .TimesheetTypeIDComboBox.ControlPermissions.ApplyPermissionType
                .TimesheetTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType
                .ProjectIDComboBox.ControlPermissions.ApplyPermissionType
                .ProjectIDComboBox_Label.ControlPermissions.ApplyPermissionType
                .MainSaveButton.ControlPermissions.ApplyPermissionType
                .MainDeleteButton.ControlPermissions.ApplyPermissionType
            End With
        End Sub


        'Implements IScreen.ShowScreen
        Public Overrides Sub ShowScreen()

            'Put the initialise code to be executed via the ShowScreen Method once 
            'the form has been drawn and the events have been enabled
            Settings.WFSV.IsSuppressEvents = True

            'reset the screen data cache items
            SCREENDATA.CacheItem = Nothing

            'Reset the combo box cache items
            SCREENDATA.CostCentreIDComboBox_CACHEITEM = Nothing
            ' Every combo cache is cleared whenever ShowScreen runs, so reopening the dialog does
            ' not reuse earlier combo data.
            SCREENDATA.TeamMemberUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.TimesheetSubTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.TimesheetTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ProjectIDComboBox_CACHEITEM = Nothing

            ' Suppression is lifted before Refresh, so the refresh below runs with events active.
            Settings.WFSV.IsSuppressEvents = False
            'need to call our own refresh
            Refresh()

            ' Assign the MainSaveButton as the AcceptButton (Enter key)
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            'CancelButton (the Escape key) is set in the Cancel button event

            'Set initial values on the controls
            DataBinder.SetControlInitialValues()

            'Initialisation has finished. This allows TAB key and ESCAPE and ENTER keys to function
            IsInitialised = True

        End Sub

        'Implements IScreen.Refresh()
        Public Overrides Sub Refresh()
            ' Controls are only rebound when the screen is not yet initialised, the binder is
            ' dirty or the screen data is invalid. Otherwise the current values are kept, while
            ' permissions, state and focus are still refreshed in that order.
            Try

                'If the update has not yet occured then call update here
                If Not IsInitialised OrElse
          _dataBinder.IsDirty OrElse
          Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

                IsContentShowing = True

                ' Refresh the control permissions
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Click, Nothing)

                'Set the State
                _businessLogic.RefreshState()

                'Set the Visible and Select state of the controls on the screen
                SelectInitialControl()

                ' CR 6682 Refresh the Screen Menu Items
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch e As ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, the critical error is only raised when IsNotValidation is
                ' also True.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        'Implements IScreen.GetScreenView
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        'Implements IScreen.KeyDown
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        'Implements IScreen.SelectInitialControl
        Public Overrides Sub SelectInitialControl()
            ' Focus and Select are both called on the chosen control. With no initial control, the
            ' first tab stop on the form is used.
            If InitialControl IsNot Nothing Then
                InitialControl().Focus()
                InitialControl().Select()
            Else
                SelectFirstControl()
            End If
        End Sub

#End Region


#Region "Friend helper Methods - Form implemented"


        ''' <summary>
        ''' Walks the tab order and recurses past controls whose TabStop is False. A Nothing from
        ''' the form at the end of the order is returned unchanged.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

            'Control recursion and set limit
            currentIndex += 1
            ' currentIndex counts steps and starts at 1 on the first call. With the default limit
            ' of 50, the 51st step returns Nothing, which bounds the recursion.
            If currentIndex > limit Then Return Nothing


            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, isForward, currentIndex, limit)

            Return ctl
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' With wrap True, moving forward from the last tab stop goes back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop in the form's own order.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' Added to fix the first control selected But assuming no permissions mess
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

        End Sub

#End Region

#Region "Friend Properties"

        ''' <summary>
        ''' Typed as Object, so calls made through Screen are bound at run time.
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
                Return _Fields
            End Get
        End Property


        ''' <summary>
        ''' True only when the active control's Name is exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

    End Class

#Region "Structures for state machine"

    ''' <summary>
    ''' All four flags are read-only and only set by the constructor, so a changed state needs a new
    ''' State value.
    ''' </summary>
    Public Structure State

        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean,
    ByVal TimesheetTypeID_IsNotInternal As Boolean,
    ByVal TimesheetTypeID_IsNotProject As Boolean)
            'Edit note = the controls are Enabled or Disabled depending on the state
            'NOTE: Don't want to make them visible or not as this would shift othe rcontrols in the same panel
            _Add = Add
            _Edit = Edit
            _TimesheetTypeID_IsNotInternal = TimesheetTypeID_IsNotInternal
            _TimesheetTypeID_IsNotProject = TimesheetTypeID_IsNotProject
        End Sub

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property TimesheetTypeID_IsNotInternal As Boolean
        Public ReadOnly Property TimesheetTypeID_IsNotProject As Boolean
    End Structure

#End Region

End Namespace
