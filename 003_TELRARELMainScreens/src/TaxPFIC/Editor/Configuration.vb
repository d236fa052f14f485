' Defines the screen configuration for the PFIC Information editor dialog. It builds and owns the
' screen's collaborators (fields, custom methods, data binder, business logic, controller and
' view), each created with a reference back to this object, and handles the screen lifecycle. The
' host is expected to call Initialise first, then ShowScreen; ShowScreen runs Refresh before it
' sets IsInitialised, so the first Refresh is the one that loads controls and runs the
' post-initialise custom methods. Any failure is routed through SetAbortAndClose and then reported
' to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxPFIC.Editor

Namespace TaxPFIC.Editor

    ''' <summary>
    ''' Screen-specific configuration layered on the shared WinForms base configuration, which
    ''' supplies the dialog form, the abort flags and the screen data used here.
    ''' </summary>
    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' The collaborators below are created lazily in Initialise and then reused, so calling
        ''' Initialise again on the same instance keeps the existing objects.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Set in Initialise by casting the interface argument; an argument of any other
        ''' implementing type raises InvalidCastException before the Try block, so it is not turned
        ''' into an abort.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

#Region " Designer Configuration "

        ''' <summary>
        ''' Holds the result of the most recent PostInitialise call so Refresh can check it for a
        ''' message and for validation.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' Defaults mean a save closes the dialog rather than resetting it for another entry.
        ''' </summary>
        Friend Property IsCloseOnSave() As Boolean = True
        Friend Property IsResetOnSave() As Boolean = False

        ''' <summary>
        ''' Typed as Object, so members called on it, such as ActiveControl and GetNextControl, are
        ''' resolved late, at run time, against the dialog form.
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
        ''' True only when the focused control's Name is exactly "CancelButton"; a control with any
        ''' other name, including a different case, gives False.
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

        ''' <summary>
        ''' Resets the screen state, sets the dialog metadata, checks the security group and then
        ''' builds the collaborators.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Cleared here so that the Refresh which ShowScreen calls later treats the screen as
            ' not yet loaded.
            IsInitialised = False

            ' Clears any earlier abort so the Finally check below reflects only failures from this
            ' call.
            ClearAbortAndClose()

            DialogWidth = 1220
            DialogHeight = 773
            ScreenName = "TaxPFIC.Editor"
            ScreenTitle = "PFIC Information"

            ' An Access Denied result for the "TDO Submissions" group stops here, before any
            ' collaborator is built; because this exit is outside the Try, the critical-error
            ' report in Finally does not run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                ' Creation order matters only where a constructor reads a sibling through this
                ' object: Fields exist before the other collaborators, and View is created last.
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

                'Load on custom method initialization values.
                _customMethods.Initialise()

            Catch ex As ScreenDataException
                ' Screen data errors carry their own message, parameter text and user message into
                ' the abort; any other exception aborts with no details.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' Runs on both success and failure, but only reports when one of the Catch blocks
                ' set the abort flag.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Applies the configured permission type to each data control and to its label, then to
        ''' the edit address, save and delete buttons.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .AccountRefTextBox.ControlPermissions.ApplyPermissionType()
                .AccountRefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AcquiredDateDatePicker.ControlPermissions.ApplyPermissionType()
                .AcquiredDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .AdditionalNoOfUnitsTextBox.ControlPermissions.ApplyPermissionType()
                .AdditionalNoOfUnitsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AdditionalValueTextBox.ControlPermissions.ApplyPermissionType()
                .AdditionalValueTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AdditionalYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .AdditionalYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .AdditionDateDatePicker.ControlPermissions.ApplyPermissionType()
                .AdditionDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .DistributionAmtTextBox.ControlPermissions.ApplyPermissionType()
                .DistributionAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DistributionDateDatePicker.ControlPermissions.ApplyPermissionType()
                .DistributionDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .EndDateDatePicker.ControlPermissions.ApplyPermissionType()
                .EndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .EndOfYearValueTextBox.ControlPermissions.ApplyPermissionType()
                .EndOfYearValueTextBox_Label.ControlPermissions.ApplyPermissionType()
                .FirstYearAcquiredYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .FirstYearAcquiredYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .FirstYearFilingYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .FirstYearFilingYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .FirstYearTradedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .FirstYearTradedYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Form8621FiledYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .Form8621FiledYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MarkToMarketYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .MarkToMarketYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .PastDistributionYear1AmtTextBox.ControlPermissions.ApplyPermissionType()
                .PastDistributionYear1AmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PastDistributionYear2AmtTextBox.ControlPermissions.ApplyPermissionType()
                .PastDistributionYear2AmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PastDistributionYear3AmtTextBox.ControlPermissions.ApplyPermissionType()
                .PastDistributionYear3AmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PFICDescTextBox.ControlPermissions.ApplyPermissionType()
                .PFICDescTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PFICNameTextBox.ControlPermissions.ApplyPermissionType()
                .PFICNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .QEFForeignPartnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .QEFForeignPartnershipYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .QEFYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .QEFYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SaleInCapitalGainYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SaleInCapitalGainYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SoldYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SoldYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
                .StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .StartOfYearNoOfUnitsTextBox.ControlPermissions.ApplyPermissionType()
                .StartOfYearNoOfUnitsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StartOfYearValueTextBox.ControlPermissions.ApplyPermissionType()
                .StartOfYearValueTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .UnreversedIinclusionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .UnreversedIinclusionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .FullAddressTextBox.ControlPermissions.ApplyPermissionType()
                .FullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        ''' <summary>
        ''' Prepares the screen for display; the order is significant because Refresh relies on
        ''' IsInitialised still being False.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            ' Events are suppressed while the cached items are cleared, so handlers do not react
            ' to the reset values.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            SCREENDATA.AdditionalYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
            SCREENDATA.FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.FirstYearFilingYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.FirstYearTradedYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.Form8621FiledYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.MarkToMarketYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.QEFYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SoldYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False

            ' With IsInitialised False this Refresh always reloads the controls and runs
            ' PostInitialise once.
            Refresh()

            ' Pressing Enter in the dialog therefore triggers the main save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            ' Records the control values only after Refresh has loaded them, and before the screen
            ' is marked initialised.
            DataBinder.SetControlInitialValues()
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                ' Controls are reloaded on the first load, when the binder reports unsaved edits,
                ' or when the screen data is invalid. For example, a later Refresh with clean and
                ' valid data skips the reload and only refreshes permissions, state and focus.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                'Only run on custom method initialisation values on the forms initialisation
                If Not IsInitialised Then
                    ' Runs only on the first Refresh, so post-initialise checks are not repeated
                    ' on later refreshes.
                    CustomMethodResult = _customMethods.PostInitialise()

                    ' A validation message is shown to the user and the screen is closed through
                    ' ValidateAndClose; any other message is raised as a ScreenDataException,
                    ' which the Catch below turns into an abort.
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            Exit Sub
                        Else
                            ' The Finally block still runs after the Exit Sub above, so both paths
                            ' end in the same abort check.
                            Throw New ScreenDataException(CustomMethodResult)
                        End If
                    End If

                End If

                ' Permissions are refreshed with the in-progress interaction type before the
                ' business state, and both come before focus is placed.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ActionInProgress, Nothing)
                _businessLogic.RefreshState()

                SelectInitialControl()

                ' The main menu is rebuilt only when the shared flag asks for a menu count
                ' refresh.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                ' Unlike Initialise, an abort is reported as critical only when IsNotValidation
                ' also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' The layout comes entirely from the view object created in Initialise, so this must not
        ''' be called before Initialise.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' Keyboard handling is forwarded unchanged to the business logic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Focus goes to the configured initial control when one is set; otherwise the first
        ''' tab-stop control on the screen gets it.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

        ''' <summary>
        ''' Finds the next control in tab order, skipping controls whose TabStop is False. Each call
        ''' adds one to currentIndex, and the search gives up with Nothing once it passes the limit.
        ''' With the default limit of 50, the first call makes the index 1, so at most 50 lookups
        ''' run and the 51st call returns Nothing.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            End If

            ' Nothing from the form, meaning no further control, is returned as is.
            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

            ' A control that is not a tab stop is skipped by recursing from it, carrying the count
            ' so the limit bounds the whole search.
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            Else
                Return nextControl
            End If

        End Function

        ''' <summary>
        ''' Uses the form's SelectNextControl with tab-stop-only, nested-control and wrap-around
        ''' set, so the selection cycles back to the start after the last control.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            Screen.SelectNextControl(currentControl, isForward, True, True, True)

        End Sub

        ''' <summary>
        ''' Starting from the form itself selects its first tab-stop control, wrapping as needed.
        ''' </summary>
        Friend Sub SelectFirstControl()

            Screen.SelectNextControl(Screen, True, True, True, True)
            ' A plain text box that receives focus this way has its text selection reset.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If

        End Sub

#End Region

    End Class
End Namespace
