' Drives a self-employment income editor screen: it reacts to control changes, looks up related
' values through the data layer, keeps required-field captions and control permissions in step
' with the entered data, and runs save, cancel and delete. Change handlers write to the shared
' Fields object, set the DataBinder dirty flag and call Main_RefreshControlPermissions, which uses
' Main_IsValid to decide whether Save is enabled. Handlers for the two yes/no combos also call
' RefreshState, which rebuilds a State snapshot and turns dependent controls to View or back. Most
' handlers report failures through SetAbortAndClose and escalate to MainForm.ScreenCriticalError.
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Managers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Address.Editor
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TaxSelfEmployment_NonUS.Editor
    ''' <summary>
    ''' Holds no data of its own beyond the last State snapshot and a dirty marker; all screen
    ''' values, controls and services are reached through the Configuration passed in.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Every handler works through this configuration: Fields for values and controls,
        ''' DataBinder for dirty tracking and persistence, DialogForm for the dialog result.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stays Nothing until RefreshState first runs, and is replaced as a whole on each call to
        ''' RefreshState.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
        ''' <summary>
        ''' The configuration is only stored here; no lookups or permission work happen until the
        ''' first event handler runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Control Events"
        ''' <summary>
        ''' Opens the address editor as a modal dialog, seeded with the current AddressID so an
        ''' existing address is edited rather than a new one started.
        ''' </summary>
        Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Address.Editor.Configuration), New Screens.Address.Editor.SpawnParameters With {.AddressID = _cfg.Fields.AddressID})
                Dim fields As Screens.Address.Editor.Fields = result.Fields
                ' Any result other than Cancel is taken as acceptance, so the screen copies back
                ' the address editor's AddressID, which may be a newly created one.
                If result.Result <> DialogResult.Cancel Then
                    .AddressID = fields.AddressID
                    ' Called directly because assigning AddressID in code does not by itself
                    ' refresh the read-only full address text.
                    _cfg.BusinessLogic.AddressID_TextChanged(sender, e)
                    _cfg.DataBinder.IsDirty = True
                    ' Runs after the dirty flag is set so Save can become enabled once the new
                    ' address also satisfies Main_IsValid.
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None)
                End If
            End With
        End Sub

        ''' <summary>
        ''' _cfg Screen KeyDown event
        ''' </summary>
        ''' <param name="e"></param>
        Public Sub KeyDown(e As KeyEventArgs)
            ' Handles keyboard shortcuts: F7 and F8 move focus, F12 and F11 only highlight Save
            ' and Cancel, and Alt+S and Alt+C actually run them.
            Try
                With _cfg
                    ' F7 and F8 both call SelectNextControl from the active control, differing
                    ' only in the Boolean flag passed.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The shortcut honours the same permission as the button itself, so Alt+S
                        ' does nothing while Save is disabled by Main_RefreshControlPermissions.
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            ' Focus moves to the button first, which also takes it off the control
                            ' being edited before the save runs.
                            _cfg.Fields.MainSaveButton.Select()
                            ' The click handler ignores its sender and event arguments, so Nothing
                            ' is passed for both.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Cancel is always set to Edit by Main_RefreshControlPermissions, so in
                        ' practice Alt+C closes the dialog whenever this screen is active.
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            _cfg.Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Checked in Finally so that either catch path ends in the critical-error screen;
                ' the same Try, Catch and Finally pattern repeats in the handlers below.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Keeps the read-only full address text in line with AddressID, fetching the FULLADDRESS
        ''' column of that address record.
        ''' </summary>
        Public Sub AddressID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .AddressID.HasValue Then
                        ' The second argument to Address.Get is Nothing here; the single
                        ' FULLADDRESS value of the returned row is read as a string.
                        .FullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID, Nothing).GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
                    Else
                        ' With no address chosen the text is cleared rather than left showing a
                        ' previous address.
                        .FullAddressTextBox.Value = Nothing
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Adds the required-field asterisk to the start-date caption when HasNoProformaData is
        ''' True, matching the rule in Main_IsValid that then demands a start date.
        ''' </summary>
        Public Sub HasNoProformaData_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .HasNoProformaData = True Then
                        .StartDateDatePicker_Label.Caption = "Date Started or Incorporated: *"
                    Else
                        .StartDateDatePicker_Label.Caption = "Date Started or Incorporated: "
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Copies flags from the selected tax return onto the screen fields, each through its own
        ''' TaxReturn_Simple.Get call, and updates the captions that depend on them.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' InclSpouse_IsNo is not used for captions; it feeds GetState, where it can
                    ' turn the TSJ type combo to View.
                    If .TaxReturnID.HasValue Then
                        .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                    Else
                        .InclSpouse_IsNo = False
                    End If

                    ' With no tax return chosen every version flag falls back to False, so none of
                    ' the version-dependent fields is required.
                    If .TaxReturnID.HasValue Then
                        .IsVersion2OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.ISVERSION2ORGREATER, True)
                    Else
                        .IsVersion2OrGreater = False
                    End If

                    ' Each version flag is followed at once by its caption handler, so the
                    ' asterisk on Used Home follows the value just loaded.
                    IsVersion2OrGreater_TextChanged(sender, e)

                    If .TaxReturnID.HasValue Then
                        .IsVersion3OrLess = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.ISVERSION3ORLESS, True)
                    Else
                        .IsVersion3OrLess = False
                    End If

                    ' A True IsVersion3OrLess marks the legacy business activity name as required,
                    ' as Main_IsValid also checks.
                    IsVersion3OrLess_TextChanged(sender, e)

                    If .TaxReturnID.HasValue Then
                        .IsVersion4OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.ISVERSION4ORGREATER, True)
                    Else
                        .IsVersion4OrGreater = False
                    End If

                    ' A True IsVersion4OrGreater marks both IRS business activity combos as
                    ' required.
                    IsVersion4OrGreater_TextChanged(sender, e)

                    If .TaxReturnID.HasValue Then
                        ' VersionNo is read as a nullable Integer, so a return with no stored
                        ' version number leaves it Nothing instead of 0; GetState compares it
                        ' against 4 and 1.
                        .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO, True)
                    Else
                        .VersionNo = Nothing
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' The business activity list depends on the chosen area, so any area change first clears
        ''' the old activity selection before reloading the list.
        ''' </summary>
        Public Sub BusinessActivityAreaIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Specific Control Logic
                    .BusinessActivityIDComboBox.SelectedValue = Nothing
                    ' With an area chosen the activity combo becomes editable and is filled only
                    ' with activities of that area; with none, it drops to View.
                    If .BusinessActivityAreaIDComboBox.SelectedValue.HasValue Then
                        .BusinessActivityIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                        ' The loaded list is kept in SCREENDATA, and a failed load throws
                        ' ScreenDataException, which the catch below turns into abort-and-close.
                        SCREENDATA.BusinessActivityIDComboBox_CACHEITEM = RENNONOR.DataLayer.BusinessActivity.Get(Nothing, .BusinessActivityAreaIDComboBox.SelectedValue, Nothing)
                        If Not SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM, False, False)
                        ' IsSuppressEvents is raised around Initialize and lowered after it,
                        ' keeping the repopulation from being handled as a user edit.
                        WFSV.IsSuppressEvents = True
                        ' Initialize binds the combo to the loaded rows, using BUSINESSACTIVITYID
                        ' as the value and BUSINESSACTIVITYFULLNAME as the text shown.
                        .BusinessActivityIDComboBox.Initialize(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.Data, BusinessActivity.Fields.BUSINESSACTIVITYID, BusinessActivity.Fields.BUSINESSACTIVITYFULLNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .BusinessActivityIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
                    End If
                    ' Marked dirty before refreshing permissions so Save can reflect this edit.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Plain edit handler: marks the record dirty and refreshes permissions so Save turns on
        ''' once Main_IsValid also passes; a business name is always required there.
        ''' </summary>
        Public Sub BusinessNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks the record dirty; Business Sq Ft is required only while UsedHome_IsYes is True.
        ''' </summary>
        Public Sub BusinessSqFtTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' A new currency makes earlier conversion figures meaningless, so exchange rates and USD
        ''' amounts are blanked on every change.
        ''' </summary>
        Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Each pair of lines clears its target whether or not a currency is selected,
                    ' so any currency change leaves these four fields empty.
                    If Not .CurrencyIDComboBox.SelectedValue.HasValue Then .ExchangeRateTextBox.Value = Nothing
                    If .CurrencyIDComboBox.SelectedValue.HasValue Then .ExchangeRateTextBox.Value = Nothing
                    If Not .CurrencyIDComboBox.SelectedValue.HasValue Then .ExchangeRate1TextBox.Value = Nothing
                    If .CurrencyIDComboBox.SelectedValue.HasValue Then .ExchangeRate1TextBox.Value = Nothing
                    If Not .CurrencyIDComboBox.SelectedValue.HasValue Then .USDIncomeTextBox.Value = Nothing
                    If .CurrencyIDComboBox.SelectedValue.HasValue Then .USDIncomeTextBox.Value = Nothing
                    If Not .CurrencyIDComboBox.SelectedValue.HasValue Then .USDLocalTaxTextBox.Value = Nothing
                    If .CurrencyIDComboBox.SelectedValue.HasValue Then .USDLocalTaxTextBox.Value = Nothing
                    ' With a currency chosen, its CURRENCYCODE is loaded from the Currency record;
                    ' with none, the code is cleared.
                    If .CurrencyIDComboBox.SelectedValue.HasValue Then .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Currency.Get(.CurrencyIDComboBox.SelectedValue, False, False, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.Currency.Fields.CURRENCYCODE, True) Else .CurrencyCodeTextBox.Value = Nothing

                End With
                ' Currency is always required by Main_IsValid, so clearing the combo disables Save
                ' here.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks the record dirty; an expense yes/no answer is always required by Main_IsValid.
        ''' </summary>
        Public Sub ExpenseYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks the record dirty; Home Sq Ft is required only while UsedHome_IsYes is True.
        ''' </summary>
        Public Sub HomeSqFtTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks the record dirty; income is always required by Main_IsValid.
        ''' </summary>
        Public Sub IncomeTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Any change to the local tax amount blanks both USD figures, as a currency change does.
        ''' </summary>
        Public Sub LocalTaxTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Each pair clears its target whether the amount is empty or not, so both USD
                    ' fields end up empty after any edit.
                    If .LocalTaxTextBox.Value Is Nothing Then .USDIncomeTextBox.Value = Nothing
                    If .LocalTaxTextBox.Value IsNot Nothing Then .USDIncomeTextBox.Value = Nothing
                    If .LocalTaxTextBox.Value Is Nothing Then .USDLocalTaxTextBox.Value = Nothing
                    If .LocalTaxTextBox.Value IsNot Nothing Then .USDLocalTaxTextBox.Value = Nothing
                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Changing the local-tax answer blanks the tax amount, recomputes LocalTax_IsYes from the
        ''' answer record, and reapplies the state-based permissions.
        ''' </summary>
        Public Sub LocalTaxYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The paired lines clear the amount whether or not an answer is selected.
                    If Not .LocalTaxYNAnswerIDComboBox.SelectedValue.HasValue Then .LocalTaxTextBox.Value = Nothing
                    If .LocalTaxYNAnswerIDComboBox.SelectedValue.HasValue Then .LocalTaxTextBox.Value = Nothing
                    ' LocalTax_IsYes is True only when an answer is chosen and its ISYES column
                    ' reads True; no answer gives False.
                    If .LocalTaxYNAnswerIDComboBox.SelectedValue.HasValue Then .LocalTax_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .LocalTaxYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(YNAnswer.Fields.ISYES, True) Else .LocalTax_IsYes = False
                    ' Called directly so the required asterisk on the amount follows
                    ' LocalTax_IsYes.
                    LocalTax_IsYes_TextChanged(sender, e)
                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)

                ' RefreshState must run after the combo value changes, because GetState reads this
                ' combo's selected row to decide whether the amount is View only.
                RefreshState()
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks the record dirty; notes are not checked by Main_IsValid, so they never decide
        ''' whether Save is enabled.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks the record dirty; the legacy name is required only while IsVersion3OrLess is True.
        ''' </summary>
        Public Sub OtherBusinessActivityNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks the record dirty; a start date is required only while HasNoProformaData is True.
        ''' </summary>
        Public Sub StartDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks the record dirty; a TSJ type is always required by Main_IsValid, even when
        ''' RefreshState has made its combo View.
        ''' </summary>
        Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Changing the used-home answer blanks both square footages, recomputes UsedHome_IsYes and
        ''' reapplies state-based permissions.
        ''' </summary>
        Public Sub UsedHomeYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Each pair clears its target whether or not an answer is chosen, so both
                    ' square footages are empty after any change.
                    If Not .UsedHomeYNAnswerIDComboBox.SelectedValue.HasValue Then .BusinessSqFtTextBox.Value = Nothing
                    If .UsedHomeYNAnswerIDComboBox.SelectedValue.HasValue Then .BusinessSqFtTextBox.Value = Nothing
                    If Not .UsedHomeYNAnswerIDComboBox.SelectedValue.HasValue Then .HomeSqFtTextBox.Value = Nothing
                    If .UsedHomeYNAnswerIDComboBox.SelectedValue.HasValue Then .HomeSqFtTextBox.Value = Nothing
                    ' UsedHome_IsYes is True only for a chosen answer whose ISYES column reads
                    ' True.
                    If .UsedHomeYNAnswerIDComboBox.SelectedValue.HasValue Then .UsedHome_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .UsedHomeYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(YNAnswer.Fields.ISYES, True) Else .UsedHome_IsYes = False

                    UsedHome_IsYes_TextChanged(sender, e)
                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)

                ' GetState reads this combo's selected row, so RefreshState runs last, after the
                ' value and flags are settled.
                RefreshState()
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region
#Region "Value Changed Events"
        ''' <summary>
        ''' Caption handlers below only add or drop the trailing asterisk; they do not change
        ''' values, dirty state or permissions.
        ''' </summary>
        Public Sub IsVersion2OrGreater_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' True marks Used Home as required, matching the IsVersion2OrGreater check in
                    ' Main_IsValid.
                    If .IsVersion2OrGreater = True Then
                        .UsedHomeYNAnswerIDComboBox_Label.Caption = "Used Home?: *"
                    Else
                        .UsedHomeYNAnswerIDComboBox_Label.Caption = "Used Home?: "
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub IsVersion3OrLess_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' True marks the legacy business activity name as required, matching
                    ' Main_IsValid.
                    If .IsVersion3OrLess = True Then
                        .OtherBusinessActivityNameTextBox_Label.Caption = "Business Activity (legacy): *"
                    Else
                        .OtherBusinessActivityNameTextBox_Label.Caption = "Business Activity (legacy): "
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub IsVersion4OrGreater_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Both IRS activity captions follow the same flag, because Main_IsValid
                    ' requires both combos while IsVersion4OrGreater is True.
                    If .IsVersion4OrGreater = True Then
                        .BusinessActivityAreaIDComboBox_Label.Caption = "IRS Business Activity Area: *"
                    Else
                        .BusinessActivityAreaIDComboBox_Label.Caption = "IRS Business Activity Area: "
                    End If
                    If .IsVersion4OrGreater = True Then
                        .BusinessActivityIDComboBox_Label.Caption = "IRS Business Activity: *"
                    Else
                        .BusinessActivityIDComboBox_Label.Caption = "IRS Business Activity: "
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub LocalTax_IsYes_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' True marks the tax due amount as required, matching the LocalTax_IsYes check
                    ' in Main_IsValid.
                    If .LocalTax_IsYes = True Then
                        .LocalTaxTextBox_Label.Caption = "Tax Return Tax Due Amt: *"
                    Else
                        .LocalTaxTextBox_Label.Caption = "Tax Return Tax Due Amt: "
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub UsedHome_IsYes_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Both square-footage captions follow UsedHome_IsYes, because Main_IsValid
                    ' requires both while it is True.
                    If .UsedHome_IsYes = True Then
                        .BusinessSqFtTextBox_Label.Caption = "Business Sq Ft: *"
                    Else
                        .BusinessSqFtTextBox_Label.Caption = "Business Sq Ft: "
                    End If
                    If .UsedHome_IsYes = True Then
                        .HomeSqFtTextBox_Label.Caption = "Home Sq Ft: *"
                    Else
                        .HomeSqFtTextBox_Label.Caption = "Home Sq Ft: "
                    End If
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region
#Region "When Changed / When Deleted Events"
#End Region
#Region "Leave Events"
        ''' <summary>
        ''' Marks the record dirty; this also fires when the area handler clears the activity combo.
        ''' </summary>
        Public Sub BusinessActivityIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' After validation the text box's change baseline is reset only when HasTextChanged
        ''' reports a change, so later checks compare against the text accepted here.
        ''' </summary>
        Public Sub LocalTaxTextBox_Validated(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .LocalTaxTextBox.HasTextChanged Then .LocalTaxTextBox.ResetPrevText()
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region
#Region "Validations and Permissions"
        ''' <summary>
        ''' Holds the last IsDirty value seen by Main_RefreshControlPermissions; it is written there
        ''' and not read anywhere else in this class.
        ''' </summary>
        Dim ov As Boolean
        ' When calling this, if you intend to both refresh permissions and to validate, validate first to set the IsMainValid flag, then call permissions so that the main save button is correctly handled
        ''' <summary>
        ''' Refreshes control permissions on _cfg screen
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
            ' Has no Try of its own, so exceptions raised here, including from Main_IsValid, reach
            ' the catch of whichever handler called it; neither optional parameter is used.
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isMainValid As Boolean = True
                ' Validity is recomputed on every call, so Save follows the latest field values
                ' without a separate validation step.
                If Not Main_IsValid() Then isMainValid = False
                If isDirty <> ov Then
                    ov = isDirty
                End If
                ' Save is enabled only when there are unsaved changes and every rule in
                ' Main_IsValid holds; for example, a dirty record with no income keeps Save at
                ' None.
                If isDirty AndAlso isMainValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If
                ' A clean screen shows the button's default caption; once dirty it reads &Cancel,
                ' with C as the access key that also backs Alt+C.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is always allowed, dirty or not.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                ' Delete is offered only for a record that already has an ID, so a new unsaved
                ' record cannot be deleted.
                If .TaxSelfEmploymentID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If
            End With
        End Sub

        ''' <summary>
        ''' Validates main tab on _cfg screen
        ''' </summary>
        ''' <returns></returns>
        Public Function Main_IsValid() As Boolean
            ' Checks the screen's required fields one by one and returns False at the first
            ' missing one; conditional rules mirror the asterisks set by the caption handlers.
            Dim f = _cfg.Fields
            If Not f.AddressID.HasValue Then
                Return False
            End If
            If Not f.TaxReturnID.HasValue Then
                Return False
            End If
            ' Required only for version 4 or later returns; SelectedValue is compared with
            ' Nothing, so an empty selection fails the check.
            If f.IsVersion4OrGreater = True AndAlso f.BusinessActivityAreaIDComboBox.SelectedValue Is Nothing Then
                Return False
            End If
            If f.BusinessNameTextBox.Value Is Nothing Then
                Return False
            End If
            ' Square footages are required only after the used-home answer resolved to yes.
            If f.UsedHome_IsYes = True AndAlso f.BusinessSqFtTextBox.Value Is Nothing Then
                Return False
            End If
            If Not f.CurrencyIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If Not f.ExpenseYNAnswerIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If f.UsedHome_IsYes = True AndAlso f.HomeSqFtTextBox.Value Is Nothing Then
                Return False
            End If
            If f.IncomeTextBox.Value Is Nothing Then
                Return False
            End If
            ' The tax due amount is required only after the local-tax answer resolved to yes.
            If f.LocalTax_IsYes = True AndAlso f.LocalTaxTextBox.Value Is Nothing Then
                Return False
            End If
            If f.IsVersion3OrLess = True AndAlso f.OtherBusinessActivityNameTextBox.Value Is Nothing Then
                Return False
            End If
            ' A missing start date fails only while HasNoProformaData is True.
            If f.HasNoProformaData = True AndAlso Not f.StartDateDatePicker.Value.HasValue Then
                Return False
            End If
            If Not f.TSJTypeIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            ' The used-home answer itself is required only for version 2 or later returns.
            If f.IsVersion2OrGreater = True AndAlso f.UsedHomeYNAnswerIDComboBox.SelectedValue Is Nothing Then
                Return False
            End If
            If f.IsVersion4OrGreater = True AndAlso f.BusinessActivityIDComboBox.SelectedValue Is Nothing Then
                Return False
            End If

            ' Reached only when no rule above failed.
            Return True
        End Function
#End Region
#Region "State Management"
        ''' <summary>
        ''' Builds a State snapshot from current field values; its flags decide which controls
        ''' RefreshState turns to View.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                ' The first two arguments are opposites: a record with no TaxSelfEmploymentID yet
                ' gives True then False, a saved record gives False then True.
                Return New State(Not .TaxSelfEmploymentID.HasValue,
                                 .TaxSelfEmploymentID.HasValue,
                                 ExactMatch(.HasProformaData, True),
                                 ExactMatch(.InclSpouse_IsNo, True),
                                 If(Not .LocalTaxYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.LocalTaxYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True), True, False),
                                 If(Not .UsedHomeYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.UsedHomeYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True), True, False),
                                 GreaterThanOrEqual(.VersionNo, 4),
                                 LessThan(.VersionNo, 4),
                                 ExactMatch(.VersionNo, 1))
            End With
        End Function

        ''' <summary>
        ''' Recomputes the state, resets each affected control's state permission, lowers some to
        ''' View, then applies them; the order keeps one call from carrying over into the next.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Stored in the field so CurrentState exposes the snapshot used for this
                    ' refresh.
                    _currentState = GetState()

                    ' Reset first so a control made View by an earlier state returns to its
                    ' default when its condition no longer holds.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .BusinessActivityAreaIDComboBox.ControlPermissions.ResetState()
                    .BusinessSqFtTextBox.ControlPermissions.ResetState()
                    .HomeSqFtTextBox.ControlPermissions.ResetState()
                    .LocalTaxTextBox.ControlPermissions.ResetState()
                    .OtherBusinessActivityNameTextBox.ControlPermissions.ResetState()
                    .StartDateDatePicker.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()
                    .UsedHomeYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .BusinessActivityIDComboBox.ControlPermissions.ResetState()

                    ' Conditions only ever lower a permission to View, so where two apply to one
                    ' control, either one makes it View.
                    If _currentState.VersionNo_LessThan4 Then .BusinessActivityAreaIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View

                    If _currentState.VersionNo_LessThan4 Then .BusinessActivityIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View

                    If _currentState.UsedHomeYNAnswerIDComboBox_IsNotYes Then .BusinessSqFtTextBox.ControlPermissions.StatePermissionType = PermissionType.View

                    ' With VersionNoEquals1, both square footages become View even when the
                    ' used-home answer is yes.
                    If _currentState.VersionNoEquals1 Then .BusinessSqFtTextBox.ControlPermissions.StatePermissionType = PermissionType.View

                    If _currentState.UsedHomeYNAnswerIDComboBox_IsNotYes Then .HomeSqFtTextBox.ControlPermissions.StatePermissionType = PermissionType.View

                    If _currentState.VersionNoEquals1 Then .HomeSqFtTextBox.ControlPermissions.StatePermissionType = PermissionType.View

                    ' A local-tax answer that is missing or not yes leaves the amount as View.
                    If _currentState.LocalTaxYNAnswerID_IsNotYes Then .LocalTaxTextBox.ControlPermissions.StatePermissionType = PermissionType.View

                    ' From version 4 the legacy free-text business activity becomes View, while
                    ' the IRS combos above stay editable.
                    If _currentState.VersionNo_GreaterThanOrEqualTo4 Then .OtherBusinessActivityNameTextBox.ControlPermissions.StatePermissionType = PermissionType.View

                    ' Note this reads HasProformaData, while the start-date caption and
                    ' Main_IsValid use HasNoProformaData.
                    If _currentState.HasProformaData Then .StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.View

                    ' The TSJ type becomes View when the return's InclSpouse_IsNo flag is True, or
                    ' for version 1 below.
                    If _currentState.InclSpouse_IsNo Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View

                    If _currentState.VersionNoEquals1 Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View

                    If _currentState.VersionNoEquals1 Then .UsedHomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View


                    ' Only applied after all conditions are set, so each control changes once per
                    ' refresh.
                    .BusinessActivityAreaIDComboBox.ControlPermissions.ApplyPermissionType()
                    .BusinessSqFtTextBox.ControlPermissions.ApplyPermissionType()
                    .HomeSqFtTextBox.ControlPermissions.ApplyPermissionType()
                    .LocalTaxTextBox.ControlPermissions.ApplyPermissionType()
                    .OtherBusinessActivityNameTextBox.ControlPermissions.ApplyPermissionType()
                    .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .UsedHomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .BusinessActivityIDComboBox.ControlPermissions.ApplyPermissionType()

                    ' Default saveable button state
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    ' Save and Delete get no state condition here; they are reset and reapplied so
                    ' their modal permissions from Main_RefreshControlPermissions take effect.
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch exData As ScreenDataException
                _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region
#Region "Save, Cancel & Delete"
        ''' <summary>
        ''' _cfg Screen Save button click event
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            ' the below value isCancelChanges will determine whether or not user get asked whether to save changes when leaving the entry screen.  Default true.
            Dim isCancelChanges = True
            ' Nothing happens unless Save currently has Edit permission, which also guards the
            ' Alt+S shortcut.
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                    ' We give the data binder a chance to do any pre-save processing (validation, last-minute field population etc)
                    If Not _cfg.DataBinder.Main_PreSave() Then Return
                    ' Save changes using the data binder
                    Dim isSaved = _cfg.DataBinder.Main_Save()
                    ' isCancelChanges is always True in this method, so the outcome depends only
                    ' on whether Main_Save succeeded.
                    If isSaved And isCancelChanges Then
                        ' Set the final dialog result
                        If _cfg.IsCloseOnSave Then
                            ' Setting DialogResult on a dialog form closes it, returning OK to the
                            ' caller.
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                ' When no specific save/reset instruction has been set, we fall here and set configuration settings so user
                                ' stays in edit mode, allowing additional saves
                                ' When force close on save/reset on save is active, we want to close / reset for edit with no save entry so we jump out
                                _cfg.IsInitialised = False ' Need to do this to prevent entry fields not refreshing
                                ' The saved record's ID is handed to the spawn parameters so the
                                ' refresh reopens it; a newly created record is reloaded with its
                                ' new ID instead of starting blank.
                                _cfg.SpawnParameters.TaxSelfEmploymentID = .TaxSelfEmploymentID
                                ' IsInitialised is cleared just before, so this refresh rebuilds
                                ' the entry fields from the saved data.
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                    ' Save-reset may at times be forced (invisible preference in _cfg config)
                    If isSaved And isCancelChanges AndAlso _cfg.IsResetOnSave Then
                        ' The reset path refreshes without setting a TaxSelfEmploymentID, so the
                        ' screen reopens with whatever spawn parameters it already held.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' _cfg Screen Cancel button click event
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            ' Closes without saving and without any prompt here; the Cancel result lets the caller
            ' ignore any changes.
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Nothing is deleted unless the user answers Yes.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    ' DialogResult becomes OK only when the delete succeeds; a failed delete
                    ' leaves the dialog open.
                    If _cfg.DataBinder.Delete Then
                        ' Set the final dialog result
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub
#End Region
    End Class
End Namespace
