' Configures the rental property editor screen and owns the helper objects that drive it.
' Initialise checks access, then builds the field set, custom methods, data binder, business
' logic, controller and view once each, passing each this Configuration as the shared hub they
' reach through its Friend properties. ShowScreen clears the cached combo items, runs Refresh,
' sets Enter to save, and only then marks the screen initialised. Because of that order, the first
' Refresh rebinds every control and runs the post-initialise check. Later refreshes rebind only
' when data is dirty or invalid. Helper methods walk the form's tab order for focus changes.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxProperty.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class-level Declarations "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Holds the parameters passed to Initialise; it is reassigned on every call.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the last result from a custom method; Refresh reads it to choose between a validation
    ''' message and a thrown ScreenDataException.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean = True

    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so calls made through Screen, such as ActiveControl and GetNextControl, are
    ''' bound at run time against the dialog form.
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

#End Region

#Region " Abstract Methods and Properties from Base Class "

    ''' <summary>
    ''' The permission check runs before the Try block, so a denied user returns without any helper
    ''' being created and without the Finally block's critical-error report.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Reset before anything else so that the Refresh called later from ShowScreen treats this
        ' as a first display.
        IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 1020

        DialogHeight = 603
        ScreenName = "TaxProperty.Editor"
        ScreenTitle = "Rental Property and Income"

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
            Return
        End If

        Try
            ' Each helper is created only when still Nothing, so calling Initialise again keeps
            ' the existing instances. Fields is built before the others.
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
            _customMethods.Initialise()

        Catch exc As ScreenDataException

            ' A ScreenDataException carries its own parameter text and user message, and these are
            ' passed through. Any other exception is reported with the exception alone.
            SetAbortAndClose(exc, exc.Message, exc.ParameterText, exc.UserErrorMessage)

        Catch exc As Exception

            SetAbortAndClose(exc)

        Finally

            ' Runs after either catch. Any failure that flagged abort-and-close, including one
            ' raised by _customMethods.Initialise, is reported as a critical error.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Applies each listed control's permission type to both the control and its label, plus the
    ''' address, save and delete buttons. A field left out of this list keeps whatever state it had.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .ConvertToRentDateDatePicker.ControlPermissions.ApplyPermissionType()
            .ConvertToRentDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
            .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .CurrentValueTextBox.ControlPermissions.ApplyPermissionType()
            .CurrentValueTextBox_Label.ControlPermissions.ApplyPermissionType()
            .EverRentedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .EverRentedYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .LandValueTextBox.ControlPermissions.ApplyPermissionType()
            .LandValueTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OtherIncomeAmtTextBox.ControlPermissions.ApplyPermissionType()
            .OtherIncomeAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
            .OtherRelationshipTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OwnershipPercentTextBox.ControlPermissions.ApplyPermissionType()
            .OwnershipPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PriorYearOtherIncomeAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
            .PriorYearOtherIncomeAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PriorYearRentAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
            .PriorYearRentAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PropertyExpenseDocYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .PropertyExpenseDocYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .PropertyExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .PropertyExpenseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .PropertyImprovementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .PropertyImprovementYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .PurchaseDateDatePicker.ControlPermissions.ApplyPermissionType()
            .PurchaseDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .PurchasePriceTextBox.ControlPermissions.ApplyPermissionType()
            .PurchasePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RentAmtTextBox.ControlPermissions.ApplyPermissionType()
            .RentAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RentDaysTextBox.ControlPermissions.ApplyPermissionType()
            .RentDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentDaysTextBox.ControlPermissions.ApplyPermissionType()
            .ResidentDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SharedOwnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .SharedOwnershipYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
            .TaxRelationshipIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .PropertyFullAddressTextBox.ControlPermissions.ApplyPermissionType()
            .PropertyFullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

            .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' Events are suppressed while the cached combo items are cleared, so control handlers do
        ' not react to the reset. They are re-enabled before Refresh so the rebinding it does
        ' behaves normally.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
        SCREENDATA.EverRentedYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.PropertyExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.PropertyImprovementYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SharedOwnershipYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        Refresh()

        ' Pressing Enter on the form triggers the save button.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        DataBinder.SetControlInitialValues()

        ' Set last so that the Refresh call above still sees a first display. That means the
        ' controls are fully rebound and PostInitialise runs exactly once.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Controls are rebound on first display, when the binder holds unsaved changes, or
            ' when the screen data is invalid. Otherwise the current values are kept.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            If Not IsInitialised Then
                CustomMethodResult = _customMethods.PostInitialise
                ' A validation message is shown, the screen is closed through ValidateAndClose,
                ' and no further refresh steps run. Any other message becomes a
                ' ScreenDataException, which is handled by the catch below.
                If CustomMethodResult.HasMessage Then
                    If CustomMethodResult.IsValidation Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                        ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                End If
            End If

            ' Permissions, the subtitle and state are recomputed on every refresh, after any
            ' rebinding, so they reflect the current data.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initialize, Nothing)

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch exc As ScreenDataException
            SetAbortAndClose(exc, exc.Message, exc.ParameterText, exc.UserErrorMessage)

        Catch exc As Exception
            SetAbortAndClose(exc)

        Finally
            ' Unlike Initialise, a critical error is reported only when abort-and-close was set by
            ' something other than a validation outcome.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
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
    ''' Skips controls whose TabStop is False by recursing, with currentIndex counting calls. For
    ''' example, if A is followed by B (TabStop False) and then C, the call from A returns C on its
    ''' second call. After 50 calls it returns Nothing, which stops endless loops over non-tab-stop
    ''' controls. A Nothing from the form is returned unchanged.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
            Return GetNextControl(ctl, isForward, currentIndex, limit)
        End If

        Return ctl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Wrap is on, so moving forward from the last tab stop goes back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Passing the form itself as the starting control selects its first tab stop. If that
        ' control is a NonMaskedTextBox, its selection is then reset.
        Screen.SelectNextControl(Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        Dim t As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox = TryCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)

        If t IsNot Nothing Then
            t.ResetSelection()
        End If
    End Sub

#End Region

End Class
End Namespace
