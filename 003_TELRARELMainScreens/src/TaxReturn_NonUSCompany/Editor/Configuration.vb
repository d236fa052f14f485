' Sets up and drives the Non-US Company Ownership editor screen. Initialise first checks the "TDO
' Submissions" permission. It then creates the Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View helpers, passing each one this object so they can reach one another through
' its Friend properties. ShowScreen clears the cached items held by the screen and grid data
' binders and empties the grid, then calls Refresh and sets the controls' initial values. Refresh
' reloads controls when needed, then refreshes grids, permissions and state, and moves the focus.
' An exception in Initialise or Refresh sets the abort flag and reports a critical error to the
' main form.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports SCREENDATA = TELRAREL.Main.Screens.TaxReturn_NonUSCompany.Editor.DataBinder
Imports Grid_DATA = TELRAREL.Main.Screens.TaxReturn_NonUSCompany.Editor.View.GridDataBinder

Namespace TaxReturn_NonUSCompany.Editor
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each helper is created only while it is still Nothing, so a second Initialise on the
        ''' same object reuses the existing helpers.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Private _SpawnParameters As SpawnParameters

        Private _CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' ShowScreen resets _IsCloseOnSave to False each time it runs, but _IsResetOnSave is only
        ''' changed through its property.
        ''' </summary>
        Private _IsCloseOnSave As Boolean = False
        Private _IsResetOnSave As Boolean = False

        Public Overrides Sub Initialise(ByVal parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' The interface value is converted to this screen's SpawnParameters type before the
            ' Try, so a failed conversion is not routed through SetAbortAndClose.
            SpawnParameters = parameters 'Inject the Specific Class parameters from the base parameters

            ' With IsInitialised False, any Refresh before ShowScreen completes will always call
            ' RefreshControls.
            IsInitialised = False

            ' Clears any abort flag left from an earlier run, so the check in Finally reflects
            ' only this call.
            ClearAbortAndClose()

            'BASIC CONFIGURATION
            DialogWidth = 920
            DialogHeight = 873               'The Default size of FORM

            ScreenName = "TaxReturn_NonUSCompany.Editor"
            ScreenTitle = "Non-US Company Ownership"

            ' The permission check runs before any helper exists. On Denied it calls AccessDenied
            ' and leaves; because this Exit Sub is outside the Try, the Finally block does not
            ' run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.Denied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            'Configuration Code
            Try
                ' Order matters: the Controller constructor reads Fields and BusinessLogic to
                ' attach event handlers, so both must exist before it is created.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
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

                ' Runs only after every helper has been created, so custom initialisation can use
                ' any of them.
                _customMethods.Initialise()

            Catch se As ScreenDataException

                ' A ScreenDataException passes its parameter text and user-facing message on; any
                ' other exception uses the generic overload.
                SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally
                'Note that the Finally is executed before the exit statement
                If IsAbortAndClose Then
                    ' Finally runs whether or not an exception occurred, so any path that sets the
                    ' abort flag ends in a critical-error report.
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If

            End Try


        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            ' Applies stored permissions to each editable control and its label, plus the add and
            ' save buttons; the cancel button and the grid are not in this list.
            With Fields

                .NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompany10PercentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompany50PercentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyFamilyPercentIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyFamilyYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyNotesTextBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyQuestionnaireYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSCompanyYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxCompanyButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed only while the caches and grid are cleared, and are switched
            ' back on before Refresh, so Refresh runs with events enabled.
            WFSV.IsSuppressEvents = True

            ' SCREENDATA and Grid_DATA are type aliases, so these are Shared members and clearing
            ' them affects every instance of these binder types.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.NonUSCompany10PercentYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.NonUSCompany50PercentYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.NonUSCompanyFamilyPercentIDComboBox_CACHEITEM = Nothing
            SCREENDATA.NonUSCompanyFamilyYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.NonUSCompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.NonUSCompanyYNAnswerIDComboBox_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so this first Refresh always calls
            ' RefreshControls.
            Refresh()

            ' Making the save button the dialog's AcceptButton lets Enter trigger a save.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            _dataBinder.SetControlInitialValues()

            _IsCloseOnSave = False

            ' Set only after the first Refresh and the initial values, so later Refresh calls skip
            ' RefreshControls unless the binder is dirty or the screen data is invalid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' For example, after ShowScreen a Refresh with IsDirty False and
                ' SCREENDATA.IsValid True skips RefreshControls and only refreshes grids,
                ' permissions, state and focus.
                If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid)) Then
                    _dataBinder.RefreshControls()
                End If

                ' The flag is set just before it is tested, so the main-tab grids are always
                ' refreshed here.
                IsContentShowing = True

                If IsContentShowing Then
                    _businessLogic.RefreshGrids_MainTab()
                End If

                ' The grid refresh can set the abort flag without throwing. In that case the
                ' permission, state and focus steps are skipped, and Finally still runs.
                If IsAbortAndClose Then
                    Exit Sub
                End If

                ' Permissions are applied before RefreshState, so the state logic runs against
                ' controls whose permissions are already set.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ApplySecurity)
                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

            Catch se As ScreenDataException

                SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally
                'Note that the Finally is executed before the exit statement
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' Builds the layout from the View on each call.
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()

            ' Uses InitialControl when one is set, otherwise falls back to the first tab-stop
            ' control on the form.
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

#Region " Screen Properties"

        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        Friend Property CustomMethodResult As ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property

        Friend Property IsCloseOnSave As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property

        Friend Property IsResetOnSave As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(value As Boolean)
                _IsResetOnSave = value
            End Set
        End Property

#End Region

#Region " Screen Methods"

        Friend ReadOnly Property Screen As Object
            Get
                Return Me.DialogForm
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
                ' Screen is typed Object, so ActiveControl here and the form calls below are
                ' late-bound against the dialog form.
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region " Tab Select Control Methods"

        ''' <summary>
        ''' Walks the tab order recursively, skipping controls whose TabStop is False. Each call
        ''' adds one to currentIndex, and a call that pushes it past limit returns Nothing. With the
        ''' default limit of 50, at most 50 controls are examined. The result is also Nothing when
        ''' the form reports no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextControl IsNot Nothing Then
                If Not nextControl.TabStop Then
                    Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)

                Else
                    Return nextControl

                End If
            End If

            Return nextControl

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Wraps at the end of the tab order and descends into nested containers, visiting tab
            ' stops only.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()

            ' Starting from the form itself selects its first tab stop. If that is a
            ' NonMaskedTextBox, its selection is then reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If

        End Sub

#End Region

    End Class
End Namespace
