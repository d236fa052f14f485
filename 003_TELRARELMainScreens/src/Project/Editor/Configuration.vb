' Sets up and drives one project editing dialog, and is the hub its helper objects are built
' around. Initialise checks the user's permission for "Projects", sizes and titles the dialog,
' then creates the fields, custom-method, data-binding, business-logic, controller and view
' helpers, each given this object as owner, and finally runs the custom initialisation. ShowScreen
' clears cached combo-box items, calls Refresh, sets the default button and initial values, and
' only then marks the screen initialised. Refresh reloads controls when needed, reapplies
' permissions, subtitle and state, and moves focus. An exception in Initialise or Refresh aborts
' and closes the screen.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports DataObjects = RalnoRo.Reporting.DataObjects
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Namespace Project.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Constructor"
        Public Sub New()

        End Sub
#End Region


#Region "Private Properties"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods


#End Region

#Region "Drop-Down Fields"

#End Region

#Region "Grids"

#End Region

#Region "Methods"
        ''' <summary>
        ''' Must run before ShowScreen, Refresh or GetScreenView, which all use the helpers created
        ''' here. Each helper is created only when its field is Nothing, so a second call reuses the
        ''' existing helpers but still resets the flags and dialog size. The DirectCast is outside
        ''' the Try, so parameters of another ISpawnParameters type raise an InvalidCastException to
        ''' the caller rather than aborting the screen.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
            ' Cleared here so that any Refresh before ShowScreen finishes reloads the controls
            ' unconditionally.
            MyBase.IsInitialised = False
            MyBase.ClearAbortAndClose()
            MyBase.DialogWidth = 1120
            MyBase.DialogHeight = 632
            MyBase.ScreenName = "Project.Editor"
            MyBase.ScreenTitle = "Project"
            ' On access denied the method returns before the Try, so no helpers are created and
            ' the Finally block below does not run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Projects", False) = PermissionType.AccessDenied Then
                MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Projects"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If
            Try
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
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

                ' Runs last, after every helper exists, so the custom initialisation can reach any
                ' of them through this object's properties.
                _customMethods.Initialise()
            Catch dataEx As ScreenDataException
                ' A ScreenDataException passes on its parameter text and user-facing message; any
                ' other exception is reported with the defaults.
                SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project\Project.Editor\Configuration.vb", "Initialise")
            Catch ex As Exception
                SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project\Project.Editor\Configuration.vb", "Initialise")
            Finally
                ' The Finally runs on success and on failure alike, and the abort flag was cleared
                ' at the start, so a critical error is raised only when this call set it.
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to each input control, to its label and to the
        ''' client selector's button, and to the save button.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .CCHFormIDTextBox.ControlPermissions.ApplyPermissionType()
                .CCHFormIDTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .FormQtyTextBox.ControlPermissions.ApplyPermissionType()
                .FormQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsUrgentCheckBox.ControlPermissions.ApplyPermissionType()
                .IsUrgentCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProjectComplexityIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProjectComplexityIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ProjectComplexityNotesTextBox.ControlPermissions.ApplyPermissionType()
                .ProjectComplexityNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProjectNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProjectNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProjectTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProjectTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .TaxYearFromComboBox.ControlPermissions.ApplyPermissionType()
                .TaxYearFromComboBox_Label.ControlPermissions.ApplyPermissionType()
                .TaxYearToComboBox.ControlPermissions.ApplyPermissionType()
                .TaxYearToComboBox_Label.ControlPermissions.ApplyPermissionType()
                .FilingMethodIDComboBox.ControlPermissions.ApplyPermissionType()
                .FilingMethodIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .OfficeNameTextBox.ControlPermissions.ApplyPermissionType()
                .OfficeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ParentProjectIDComboBox.ControlPermissions.ApplyPermissionType()
                .ParentProjectIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' The cached items are cleared while events are suppressed, and events are enabled
            ' again before Refresh and the later steps run.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ProjectTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.TaxYearFromComboBox_CACHEITEM = Nothing
            SCREENDATA.TaxYearToComboBox_CACHEITEM = Nothing
            SCREENDATA.FilingMethodIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ParentProjectIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False at this point, so this first Refresh always calls
            ' RefreshControls.
            Refresh()
            ' Form.AcceptButton makes Enter in the dialog click the save button.
            Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            MyBase.IsInitialised = True
        End Sub

        ''' <summary>
        ''' Controls are reloaded when the screen is not yet initialised, the binder is dirty, or
        ''' SCREENDATA is invalid. For example, a later Refresh with clean and valid data skips
        ''' RefreshControls but still reapplies permissions, subtitle, state and focus.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                If Not IsInitialised OrElse
                  _dataBinder.IsDirty OrElse
                  SCREENDATA.IsValid = False Then
                    _dataBinder.RefreshControls()
                End If
                MyBase.IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.View, Nothing)
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                SelectInitialControl()
                ' The main form's menu items are refreshed only when RENNONOR.IsRefreshMenuCount
                ' is set.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch dataEx As ScreenDataException
                SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project\Project.Editor\Configuration.vb", "Refresh")
            Catch ex As Exception
                SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Project\Project.Editor\Configuration.vb", "Refresh")
            Finally
                ' Unlike Initialise, a critical error is raised here only when IsNotValidation is
                ' also true.
                If MyBase.IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Requires Initialise to have created _view first.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' A configured InitialControl takes priority; otherwise focus goes to the first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else : SelectFirstControl()
            End If
        End Sub
#End Region
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Typed Object, so every call made through Screen is resolved late, at run time.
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
        ''' True only when the focused control's Name equals "CancelButton"; the check goes by name,
        ''' not by control identity.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#Region "Control Navigation"

        ''' <summary>
        ''' Walks Screen.GetNextControl and skips controls whose TabStop is False by recursing with
        ''' an incremented counter. With the default limit of 50, at most 50 lookups are made; call
        ''' 51 returns Nothing without looking. For example, if the next two controls are not tab
        ''' stops, the third lookup returns the control after them. Enabled is not checked here.
        ''' </summary>
        Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional ByVal currentIndex As Int32 = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

            currentIndex += 1
            If currentIndex > limit Then
                GetNextControl = Nothing
                Exit Function
            End If

            Dim n As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            ' Exit Function leaves the function's return value at Nothing.
            If n Is Nothing Then Exit Function 'will occur when last tab stops reached

            If Not n.TabStop Then
                Return GetNextControl(n, isForward, currentIndex, limit)
            Else
                Return n
            End If

            ' http://www.vbforums.com/showthread.php?t=591476

        End Function

        '- SelectNextControl is a NON-RECURSIVE system function to select the next control 
        'Tabstop AND Enabled are what determines focus capability
        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
            ' Unlike GetNextControl, this asks the form to do the selection. With wrap set, moving
            ' past the last tab stop returns to the first one, and nested includes controls inside
            ' child containers.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
            ' http://www.vbforums.com/showthread.php?t=591476
        End Sub

        '- SelectFirstControl: NON-RECURSIVE fetch the 'first' Tabstop (both defined and found by MSFT in runtime as it is not written anywhere) = SelectFirstControl()

        Friend Sub SelectFirstControl()
            ' Starting from the dialog itself and moving forward selects the first tab stop in tab
            ' order.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

        End Sub
#End Region


    End Class
End Namespace
