' Sets up and drives the PFIC editor screen on top of the base configuration class. Initialise
' checks the user's permission, then builds the field map, custom methods, data binder, business
' logic, event controller and layout, giving each this configuration as shared state, and calls
' CustomMethods.Initialise. ShowScreen clears cached screen and grid data, refreshes, makes Enter
' press the save button and records initial control values. Refresh rebinds controls when needed,
' reloads the grid and reapplies permissions, state and focus. Failures set the abort flag and are
' reported through the main form's critical-error handler.
Imports RalnoRo.WinForms.Controls

Namespace TaxReturn_PFIC.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' The screen's collaborating components, each created once in Initialise and reused if
        ''' Initialise runs again.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#Region ":: LOCAL VARIABLES :::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::"

        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
        ''' <summary>
        ''' Starts False and is set back to False by every ShowScreen.
        ''' </summary>
        Private _IsCloseOnSave As Boolean = False
        Private _IsResetOnSave As Boolean = False

#End Region

#Region ":: ENCAPSULATED VARIABLES ::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::"

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal objValue As SpawnParameters)
                _SpawnParameters = objValue
            End Set
        End Property

        Friend Property CustomMethodResult() As TELRAREL.Common.Structures.ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(ByVal objValue As TELRAREL.Common.Structures.ICustomMethodResult)
                _CustomMethodResult = objValue
            End Set
        End Property

        Friend Property IsCloseOnSave() As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(ByVal value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property

        Friend Property IsResetOnSave() As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(ByVal value As Boolean)
                _IsResetOnSave = value
            End Set
        End Property

        Friend ReadOnly Property Screen As Object
            Get
                ' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl calls
                ' through Screen are late-bound and resolved at run time.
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

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Me.Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region ":: CLASS OVERROADS ::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::"

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' The argument is the interface type while the property is the concrete
            ' SpawnParameters, so the conversion happens at run time and fails if another
            ' implementation is passed.
            Me.SpawnParameters = spawnParameters
            Me.IsInitialised = False
            ' Clears any abort left from an earlier run, so the Finally block below reports only
            ' failures from this call.
            Me.ClearAbortAndClose()

            Me.DialogWidth = 870
            Me.DialogHeight = 563

            Me.ScreenName = "TaxReturn_PFIC.Editor"
            Me.ScreenTitle = "Passive Foreign Investment Companies"

            ' The permission check runs before any component is built; on denial the method
            ' returns with nothing created and IsInitialised still False.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
                Return
            End If

            Try

                ' Order matters: Controller's constructor reads Fields and BusinessLogic, so both
                ' must exist first. The Nothing checks keep a repeated Initialise from building a
                ' second Controller, which would attach every event handler again.
                If _fields Is Nothing Then _fields = New Fields(Me)                ' Field Mapping
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)        ' Custom Method
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)            ' Data Flow
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)        ' Business Logic
                If _controller Is Nothing Then _controller = New Controller(Me)            ' Events
                If _view Is Nothing Then _view = New View(Me)                    ' Layout

                _customMethods.Initialise()
            Catch dataExp As TELRAREL.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(dataExp, dataExp.Message, dataExp.ParameterText, dataExp.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Runs whether setup succeeded or threw, but reports only when one of the catches
                ' above set the abort flag.
                If Me.IsAbortAndClose Then
                    Main.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .PFICCriteriaYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .PFICCriteriaYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .PFICStatementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .PFICStatementYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .PFICYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .PFICYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .Main_AddTaxPFICButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()
            ' This shared flag is set only while the caches and grid are cleared, and is reset
            ' before Refresh runs.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing
            SCREENDATA.PFICCriteriaYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.PFICStatementYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.PFICYNAnswerIDComboBox_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            Me.Fields.Grid.Clear()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            Me.Refresh()

            ' DirectCast throws if DialogForm is not a Form.
            DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

            ' Initial values are captured only after Refresh has bound and loaded the controls.
            Me.DataBinder.SetControlInitialValues()
            Me.IsCloseOnSave = False
            ' Set last, so the Refresh called above still sees IsInitialised False and always
            ' rebinds.
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Rebinds only if the screen is not yet initialised, the binder reports changes,
                ' or SCREENDATA is not valid. For example, the Refresh inside ShowScreen always
                ' rebinds because IsInitialised is still False at that point.
                If (Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid) Then
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                If Me.IsContentShowing Then
                    ' The grid on the main tab is reloaded on every Refresh, even when the
                    ' controls were not rebound.
                    _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                End If

                ' If the grid load set the abort flag, the permission, state and focus steps are
                ' skipped; the Finally block still runs.
                If Me.IsAbortAndClose Then Return

                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.TabNavigation, Nothing)
                _businessLogic.RefreshState()
                SelectInitialControl()

                If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch dataExp As TELRAREL.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(dataExp, dataExp.Message, dataExp.ParameterText, dataExp.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, a failure here is reported only when IsNotValidation is also
                ' set.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    Main.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return Me._view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Focus and then Select are both called on the chosen control; with no initial
            ' control, focus falls back to the first tab stop.
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstControl()
            End If
        End Sub

#End Region

#Region ":: CLASS HELPERS :::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::"

        ''' <summary>
        ''' Walks the dialog's tab order from currentControl and skips controls whose TabStop is
        ''' False by recursing, counting steps in currentIndex. It returns Nothing at the end of the
        ''' order or once the count passes limit. For example, with the default limit of 50, a run
        ''' of non-tab-stop controls gives indexes 1, 2 and so on, and the 51st call returns
        ''' Nothing, which then passes back up as the result.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            Else
                Dim ctl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

                If ctl IsNot Nothing AndAlso ctl.TabStop = False Then ctl = GetNextControl(currentControl:=ctl, isForward:=True, currentIndex:=currentIndex, limit:=limit)

                Return ctl
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Wraps past the last control, moves into nested containers and stops only on tab-stop
            ' controls.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab-stop control.
            Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
            If TypeOf (Me.Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class

End Namespace
