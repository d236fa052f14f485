' Sets up the marital-status editor dialog and connects the objects that run it. Initialise checks
' the user's permission, then creates the fields, custom methods, data binder, business logic,
' controller and view, passing this configuration to each so they can reach one another through
' its properties. ShowScreen clears the cached combo-box items while events are suppressed, then
' calls Refresh, which reloads the controls only when needed and then refreshes permissions, state
' and focus. Errors during initialisation or refresh go through SetAbortAndClose and are reported
' to the main form. The navigation helpers move focus between controls and skip those that are not
' tab stops.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_MaritalStatus.Editor
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration
        'Main
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Of the collaborators created in Initialise, this is the only one whose own Initialise is
        ''' called there.
        ''' </summary>
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Set by a cast that Initialise performs before its Try block, so a parameter object of
        ''' another type throws to the caller instead of reaching SetAbortAndClose.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Typed as Object, so members used on it, such as ActiveControl, GetNextControl and
        ''' SelectNextControl, are bound late, at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Screen = DialogForm
            End Get
        End Property
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                BusinessLogic = _businessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                DataBinder = _dataBinder
            End Get
        End Property
        Friend ReadOnly Property Fields As Fields
            Get
                ' _fields comes from the base class and is cast to this screen's Fields type on
                ' each read.
                Fields = CType(_fields, Fields)
            End Get
        End Property
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the focused control's Name is exactly "CancelButton", using the
                ' project's default string comparison.
                IsCancelButtonActive = (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                CustomMethods = _customMethods
            End Get
        End Property


        'macro-generated
        Public Overrides Sub Initialise(parameters As ISpawnParameters)
            ' Clears the initialised flag and any earlier abort state first, so an abort left over
            ' from a previous run cannot trigger the critical-error report in the Finally block
            ' below.
            Me.SpawnParameters = CType(parameters, SpawnParameters) : IsInitialised = False : ClearAbortAndClose()
            'Configuration
            MyBase.DialogWidth = 620
            MyBase.DialogHeight = 980
            MyBase.ScreenName = "TaxReturn_MaritalStatus.Editor"
            MyBase.ScreenTitle = "Marital Status"

            ' Only the AccessDenied permission stops here; Exit Sub skips the Try block, so no
            ' collaborators are created on this path and the Finally report does not run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise") : Exit Sub
            End If
            'Initialise
            Try
                ' Each object is created only when missing, so calling Initialise again reuses the
                ' existing instances. They are built in this order, Fields first and View last,
                ' each receiving this configuration.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Runs only after all six objects exist, so custom initialisation can reach any of
                ' them through this configuration.
                _customMethods.Initialise()
            Catch ex As ScreenDataException
                ' ScreenDataException supplies its parameter text and user message to the abort;
                ' any other exception is passed on its own.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Reached after either catch, or after a normal run, and reports the screen as
                ' failed only if an abort was recorded during this call.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub
        Public Overrides Sub ApplyInitialPermissions()
            ' Applies the permission type to each input control and to its label separately, then
            ' to the clear and save buttons.
            With Fields
                .CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
                .CompositeSpouseSocialSecurityNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InclSpouseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .InclSpouseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MaritalStatusIDComboBox.ControlPermissions.ApplyPermissionType()
                .MaritalStatusIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MaritalStatusTextTextBox.ControlPermissions.ApplyPermissionType()
                .MaritalStatusTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseAmericanOrGreenCardYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseBirthDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseBirthDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .SpouseDeductionIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseDeductionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .SpouseEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseFirstNameTextBox.ControlPermissions.ApplyPermissionType()
                .SpouseFirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseForeignIncomeYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseGreenCardYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseLastNameTextBox.ControlPermissions.ApplyPermissionType()
                .SpouseLastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseLivedUSEndDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseLivedUSEndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .SpouseLivedUSStartDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseLivedUSStartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseLivedUSYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseLivedWithEndDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseLivedWithEndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .SpouseLivedWithIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseLivedWithIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseLivedWithStartDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseLivedWithStartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .SpouseMiddleNameTextBox.ControlPermissions.ApplyPermissionType()
                .SpouseMiddleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseNationalityCountry1IDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseNationalityCountry1IDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseNationalityCountry2IDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseNationalityCountry2IDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseNationalityCountry3IDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseNationalityCountry3IDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseNationalityTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseNationalityTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseOccupationTextBox.ControlPermissions.ApplyPermissionType()
                .SpouseOccupationTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseVisaTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseVisaTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseVisaTypeTextTextBox.ControlPermissions.ApplyPermissionType()
                .SpouseVisaTypeTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_ClearProformaSpouseInfoButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        Public Overrides Sub ShowScreen()
            ' Events are suppressed so that clearing the cached combo-box items does not fire
            ' change handlers before the controls are refreshed.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.InclSpouseYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.MaritalStatusIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseDeductionIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseGreenCardYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseLivedUSYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseLivedWithIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseNationalityCountry1IDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseNationalityCountry2IDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseNationalityCountry3IDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseNationalityTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseVisaTypeIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False here after Initialise, so this Refresh reloads the
            ' controls whatever the dirty and validity flags say.
            Refresh()
            ' Pressing Enter in the dialog triggers the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            ' Set last, so that every refresh during ShowScreen forces a control reload.
            IsInitialised = True
        End Sub
        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded when any of three checks fails: on the first show, when
                ' the binder is dirty, or when the screen data is invalid. For example, a later
                ' Refresh with a clean binder and valid data skips the reload and only refreshes
                ' permissions, state and focus.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
                IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions()
                _businessLogic.RefreshState()
                SelectInitialControl()
                ' Menu items are refreshed only when this shared flag asks for it.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, a refresh failure is reported as critical only when
                ' IsNotValidation is also true.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub
        Public Overrides Function GetScreenView() As LayoutPanel
            ' Each call asks the view to build a new layout rather than returning a stored one.
            Return _view.CreateScreen()
        End Function
        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            ' All key handling for the screen is delegated to the business logic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' A preset InitialControl takes priority: it is focused and selected, and the method
            ' returns; otherwise the first tab-stop control is chosen.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus() : InitialControl.Select() : Return
            End If
            SelectFirstControl()
        End Sub

        'Control Navigation
        Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            ' currentIndex counts recursive steps as a guard. With the default limit of 50, the
            ' 51st call returns Nothing, so a form whose controls are all non-tab-stop ends the
            ' search instead of recursing without end.
            currentIndex += 1 : If currentIndex > limit Then Return Nothing
            Dim ctlnext As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctlnext IsNot Nothing AndAlso Not ctlnext.TabStop Then
                ' The recursive call passes True, so after the first skipped control the search
                ' continues forward whatever isForward was.
                Return GetNextControl(ctlnext, True, currentIndex, limit)
            Else
                ' Returns a tab-stop control, or Nothing when the form reports no next control.
                Return ctlnext
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
            ' Only tab-stop controls are chosen, nested children are searched, and the search
            ' wraps from the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the screen itself selects the first tab-stop control in tab order.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' Only when focus lands on a NonMaskedTextBox is its selection reset; other control
            ' types keep their default selection behaviour.
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End Sub
    End Class
End Namespace
