' Sets up the Non-US Company editor screen on the framework's base configuration. It creates the
' screen's collaborators (fields, custom methods, data binder, business logic, controller, view)
' and owns them, passing each this object so they share its state. Initialise must run first.
' ShowScreen then clears the cached combo items, refreshes the controls, makes Save the accept
' button and marks the screen initialised. Refresh reloads data only when needed but always
' reapplies permissions and state. Exceptions in Initialise or Refresh go to abort-and-close
' handling, which reports a critical screen error.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxCompany.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
        ''' <summary>
        ''' Both save flags are set by the constructor and exposed as Friend properties, so the
        ''' collaborators can read or change them.
        ''' </summary>
        Private _IsCloseOnSave As Boolean
        Private _IsResetOnSave As Boolean

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Default behaviour is close-on-save on and reset-on-save off.
        ''' </summary>
        Public Sub New()
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Shadows hides the base member behind this screen's parameter type. Initialise fills it
        ''' by casting the framework parameters, so any other runtime type throws during that cast.
        ''' </summary>
        Public Shadows Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property
        Friend Property CustomMethodResult() As ICustomMethodResult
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
        ''' <summary>
        ''' Returned as Object, so calls made through it (ActiveControl, GetNextControl,
        ''' SelectNextControl) are resolved at run time.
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
        ''' <summary>
        ''' Casts the base class's field set to this screen's Fields type. It is Nothing until
        ''' Initialise creates it.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' Compares the focused control's Name with the literal "CancelButton", so renaming that
        ''' control changes the result.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return If(Screen.ActiveControl.Name = "CancelButton", True, False)
            End Get
        End Property
        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region " Methods "

        Public Overrides Sub Initialise(initialParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            SpawnParameters = CType(initialParameters, SpawnParameters)
            ' Clears the initialised and abort flags so that a repeated Initialise starts from a
            ' clean state.
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 458
            ScreenName = $"TaxCompany.Editor"
            ScreenTitle = "Non-US Company"
            ' The permission check runs before the Try block. On denial, Exit Sub leaves before
            ' any collaborator exists, and the Finally critical-error report does not run for this
            ' path.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise") : Exit Sub
            Try
                ' Order matters because each constructor receives Me. Controller's constructor
                ' subscribes to Fields controls using BusinessLogic handlers, so both must exist
                ' before it. The Nothing checks keep existing instances on re-initialisation, so
                ' handlers are not attached a second time.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                ' Custom methods are initialised only after every collaborator has been created.
                _customMethods.Initialise()
            Catch ex As ScreenDataException
                ' Screen data exceptions carry extra parameter text and a user-facing message,
                ' which are passed on. Every other exception passes only itself.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs after either catch and also after success, but reports only when one of the
                ' catches set the abort flag.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            ' Labels and their inputs are permissioned separately, as are Save and Delete. The
            ' Cancel button is not in this list.
            With Fields
                .CompanyNameTextBox.ControlPermissions.ApplyPermissionType()
                .CompanyNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .CompanyQuestionnaireYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CompleteBeforeApril15YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .CompleteBeforeApril15YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ContinueToFileYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ContinueToFileYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ExtensionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ExtensionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Form5471FiledTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .Form5471FiledTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Ownership100PercentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .Ownership100PercentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .TreatAsFDEYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .TreatAsFDEYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()
            ' Events stay suppressed only while the cached items are cleared. They are switched
            ' back on before Refresh, so Refresh's control updates run with events enabled.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            SCREENDATA.CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM = Nothing

            SCREENDATA.CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM = Nothing

            SCREENDATA.ContinueToFileYNAnswerIDComboBox_CACHEITEM = Nothing

            SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing

            SCREENDATA.ExtensionYNAnswerIDComboBox_CACHEITEM = Nothing

            SCREENDATA.Form5471FiledTypeIDComboBox_CACHEITEM = Nothing

            SCREENDATA.Ownership100PercentYNAnswerIDComboBox_CACHEITEM = Nothing

            SCREENDATA.TreatAsFDEYNAnswerIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False
            ' Refresh runs while IsInitialised is still False (it becomes True only at the end),
            ' so the first show always takes the RefreshControls branch.
            Refresh()
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded if the screen is not yet initialised, the binder is dirty,
                ' or the screen data is invalid. Example: after ShowScreen, a Refresh with a clean
                ' binder and valid data skips the reload but still reapplies permissions, the
                ' subtitle and state.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
                IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions()
                Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, the critical error is reported only when IsNotValidation is
                ' also true.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Uses the configured initial control if there is one, otherwise the first tab stop on the
        ''' form.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Each call adds 1 to currentIndex and stops at limit. With the defaults, the 51st call
        ''' returns Nothing, so a chain of controls without TabStop cannot recurse without end.
        ''' Controls without TabStop are skipped, and every step after the first moves forward
        ''' whatever isForward was.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim objCtrl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
            If Not objCtrl Is Nothing AndAlso Not objCtrl.TabStop Then
                Return GetNextControl(objCtrl, True, currentIndex, limit)
            End If
            Return objCtrl
        End Function
        ''' <summary>
        ''' Moves focus using the WinForms rules: tab stops only, nested containers included,
        ''' wrapping at the end.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab-stop control.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' If that control is a NonMaskedTextBox, its selection is also reset.
            If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End Sub

#End Region

    End Class

End Namespace
