' Drives the start-of-tax-return editor screen: it reacts to keyboard shortcuts, client selection
' and answer changes, clears answers that depend on a changed value, and decides which controls
' are editable and when Save is enabled. Each change handler follows one chain: clear the
' dependent values, mark the DataBinder dirty, call Main_RefreshControlPermissions (which uses
' Main_IsValid to gate Save), and, where the change affects the ReadOnly rules, call RefreshState
' (which builds a State through GetState and reapplies per-control rules). All shared screen data
' lives on the Configuration given to the constructor and is reached through its Fields,
' DataBinder, CustomMethods, SpawnParameters and DialogForm. Handler errors become an abort flag
' on that configuration. MainSaveButton_Click runs the binder's and the custom pre-save, save and
' post-save steps in a fixed order before it closes, reloads or resets the screen.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Namespace TaxReturn_Start.Editor
Public Class BusinessLogic
    #Region "Fields"
        ''' <summary>
        ''' Screen configuration set once by the constructor; every method reaches the controls,
        ''' data binder, dialog form, custom methods and spawn parameters through it.
        ''' </summary>
        Dim _cfg as Configuration
        ''' <summary>
        ''' Last State built by GetState; only RefreshState replaces it.
        ''' </summary>
        Dim _currentState As State
    #End Region 'Fields
    #Region "Properties"
        ''' <summary>
        ''' Returns the flags from the last RefreshState pass without recomputing them, so it can
        ''' lag behind the fields until RefreshState runs again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
    #End Region 'Properties
    #Region "Constructors"

        ''' <summary>
        ''' Only stores the configuration; all work happens later in the handlers.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
    #End Region 'Constructors
    #Region "Methods"
        ''' <summary>
        ''' Maps function keys and Alt shortcuts to navigation and the two main buttons. F7 and F8
        ''' call SelectNextControl from the active control with False and True. F12 and F11 only
        ''' highlight Save and Cancel, while Alt+S and Alt+C run the click handlers, and only when
        ''' that button's current permission is Edit. In VB '=' binds tighter than 'And', so 'e.Alt
        ''' And e.KeyCode = Keys.S' means Alt is held and the key is S.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            ' Same guard as the other handlers here. A ScreenDataException passes its message,
            ' parameter text and user message to SetAbortAndClose, and any other exception is
            ' passed as is. The Finally block shows the critical-error screen whenever the abort
            ' flag is set, even if the flag was set before this call.
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The permission is checked before the button is selected, so focus moves
                        ' only when the save can go ahead; MainSaveButton_Click checks it again
                        ' itself.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainSaveButton.Select()
                            ' Sender and args are Nothing here; the save handler forwards them
                            ' unchanged to the custom pre-save and post-save methods.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainCancelButton.Select()
                            ' CancelButton_Click does not read its arguments, so passing Nothing
                            ' is enough.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Opens the client selector as a dialog and copies the chosen client's ID and name into
        ''' the fields. The selector receives Main_IsActive True only when TaxReturnID is Nothing.
        ''' There is no try/catch here, so exceptions from the dialog reach this handler's caller
        ''' instead of the abort flag.
        ''' </summary>
        Public Sub ClientIDSelectorButton_Click(
                    sender As Object,
                    e As EventArgs)
            With _cfg.Fields
                  Dim screenResult As ScreenResult = MainForm.OpenDialog(
                        GetType(Screens.Client.Selector.Configuration),
                        New Screens.Client.Selector.SpawnParameters With {.Main_IsActive = _cfg.Fields.TaxReturnID Is Nothing, .ClientID = Nothing})
                ' Any dialog result other than Cancel is treated as a selection.
                If screenResult.Result <> DialogResult.Cancel Then
                    ' The previous ID is kept so the dependent reload below runs only when the
                    ' client actually changes.
                    Dim tempLastValue As Integer? = .ClientID
                    ' Events are suppressed while the ID and the display text are both written,
                    ' and ClientIDSelector_TextChanged is called explicitly afterwards instead.
                    WFSV.IsSuppressEvents = True
                    .ClientID = DirectCast(screenResult.Fields, Screens.Client.Selector.Fields).ClientID
                    .ClientIDSelector.Value = DirectCast(screenResult.Fields, Screens.Client.Selector.Fields).ClientName
                    WFSV.IsSuppressEvents = False
                    ' Comparing Integer? values with <> gives Nothing when either side is Nothing,
                    ' and If treats that as False, so the two extra clauses catch a change to or
                    ' from no client. Example: old Nothing and new 5 make the first test Nothing
                    ' and the second True, so the reload runs; old 5 and new 5 make all three
                    ' False, so nothing reloads.
                    If tempLastValue <> .ClientID OrElse _
                            (tempLastValue Is Nothing AndAlso .ClientID IsNot Nothing) OrElse _
                            (tempLastValue IsNot Nothing AndAlso .ClientID Is Nothing) Then
                        _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                    End If
                End If
            End With
        End Sub
        #Region "Form Events"
        ''' <summary>
        ''' Adds the required asterisk to the Proforma question while HasProforma is set, matching
        ''' the rule in Main_IsValid that then requires a Proforma answer.
        ''' </summary>
        Public Sub HasProforma_TextChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields

                    If .HasProforma Then
                        .ProformaYNAnswerIDComboBox_Label.Caption = "Use Proforma Data?: *"
                    Else
                        .ProformaYNAnswerIDComboBox_Label.Caption = "Use Proforma Data?: "
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Adds the required asterisk to the copy-from question while IsCopyFromRequired is set,
        ''' matching the rule in Main_IsValid that then requires a copy-from answer.
        ''' </summary>
        Public Sub IsCopyFromRequired_TextChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields

                    If .IsCopyFromRequired Then
                        .CopyFromYNAnswerIDComboBox_Label.Caption = "Copy From Another Tax Year?: *"
                    Else
                        .CopyFromYNAnswerIDComboBox_Label.Caption = "Copy From Another Tax Year?: "
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        #End Region 'Form Events
        #Region "Control Events"
        ''' <summary>
        ''' Rebuilds everything that depends on the client. Both dependent combos are cleared. With
        ''' a client, their lists are reloaded for that client and their dependency permission
        ''' becomes Edit; without one, they become ReadOnly and the other client-specific answers
        ''' are cleared. It then marks the data dirty and reruns both permission passes, so Save and
        ''' the ReadOnly rules follow the new client.
        ''' </summary>
        Public Sub ClientIDSelector_TextChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields

                    'FromTaxReturnIDComboBox
                    .FromTaxReturnIDComboBox.SelectedValue = Nothing
                    ' Cleared before the reload so a return ID from the previous client cannot
                    ' stay selected.
                    If .ClientID IsNot Nothing Then
                        .FromTaxReturnIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                        ' The loaded result is kept on SCREENDATA. A failed load is turned into a
                        ' ScreenDataException, which the catch below turns into an abort of the
                        ' screen.
                        SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxReturn_CopyFromList.Get(
                               .ClientID)
                        If Not SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM, False, False)
                        ' Events are suppressed only around Initialize, so rebinding the list does
                        ' not run the combo's change handling for the values it sets.
                        WFSV.IsSuppressEvents = True
                        .FromTaxReturnIDComboBox.Initialize(
                            SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM.Data,
                            TaxReturn_CopyFromList.Fields.TAXRETURNID,
                            TaxReturn_CopyFromList.Fields.TAXYEARFULLNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .FromTaxReturnIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'TaxYearComboBox
                    .TaxYearComboBox.SelectedValue = Nothing
                    If .ClientID IsNot Nothing Then
                        .TaxYearComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                        ' The second argument tells the lookup whether a new return is being
                        ' added, that is, whether TaxReturnID is Nothing.
                        SCREENDATA.TaxYearComboBox_CACHEITEM = RENNONOR.DataLayer.TaxYear_AddTaxReturnList.Get(
                               .ClientID,
                               .TaxReturnID Is Nothing)
                        If Not SCREENDATA.TaxYearComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxYearComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        ' The tax year column serves as both the value and the display text.
                        .TaxYearComboBox.Initialize(
                            SCREENDATA.TaxYearComboBox_CACHEITEM.Data,
                            TaxYear_AddTaxReturnList.Fields.TAXYEAR,
                            TaxYear_AddTaxReturnList.Fields.TAXYEAR)
                        WFSV.IsSuppressEvents = False
                    Else
                        .TaxYearComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    ' With no client every client-specific answer is reset, so Main_IsValid and
                    ' GetState see empty selections.
                    If .ClientID Is Nothing Then .CopyFromYNAnswerIDComboBox.SelectedValue = Nothing
                    If .ClientID Is Nothing Then .CountryIDComboBox.SelectedValue = Nothing
                    If .ClientID Is Nothing Then .ProformaYNAnswerIDComboBox.SelectedValue = Nothing
                    If .ClientID Is Nothing Then .TaxYearComboBox.SelectedValue = Nothing

                End With
                ' Dirty is set even when the same lists were reloaded, so Cancel shows '&Cancel'
                ' and Save can enable once the form is valid.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Only marks the data dirty and reruns Main_RefreshControlPermissions. GetState does not
        ''' read the SSN, so no ReadOnly rule can change and RefreshState is not needed.
        ''' </summary>
        Public Sub CompositeValidateSocialSecurityNoTextBox_TextChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Consent is read by neither Main_IsValid nor GetState, so only the dirty flag and the
        ''' Save check need updating.
        ''' </summary>
        Public Sub ConsentYNAnswerIDComboBox_SelectedValueChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Any change of the copy-from answer clears the chosen source return, whichever way it
        ''' went. CopyFrom_IsYes is then recomputed from the ISYES column of the YNAnswer row for
        ''' the selected ID, or set to False when nothing is selected. The label handler is called
        ''' directly because the flag is set in code here. Example: an answer whose ISYES is True
        ''' puts ' *' on the source-return label and makes Main_IsValid demand a source return.
        ''' </summary>
        Public Sub CopyFromYNAnswerIDComboBox_SelectedValueChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields

                    If .CopyFromYNAnswerIDComboBox.SelectedValue Is Nothing Then .FromTaxReturnIDComboBox.SelectedValue = Nothing
                    If .CopyFromYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .FromTaxReturnIDComboBox.SelectedValue = Nothing
                    ' ISYES is read through a fresh YNAnswer lookup, while GetState reads the same
                    ' column from the combo's SelectedDataRow.
                    If .CopyFromYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .CopyFrom_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .CopyFromYNAnswerIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(YNAnswer.Fields.ISYES) Else .CopyFrom_IsYes = False
                    CopyFrom_IsYes_TextChanged(sender, e)
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                    ' RefreshState reruns because GetState reads this answer's ISYES to decide
                    ' whether the source-return combo is locked.
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Country is required by Main_IsValid but not read by GetState, so only the Save check is
        ''' rerun.
        ''' </summary>
        Public Sub CountryIDComboBox_SelectedValueChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Changing the Proforma answer always clears the SSN, the birth date and the copy-from
        ''' answer. It then sets Proforma_IsYes from the answer's ISYES, or False when nothing is
        ''' selected, and refreshes both validation labels. Example: a Yes answer puts ' *' on both
        ''' labels, and Main_IsValid then needs both the SSN and the birth date before Save enables.
        ''' </summary>
        Public Sub ProformaYNAnswerIDComboBox_SelectedValueChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields

                    If .ProformaYNAnswerIDComboBox.SelectedValue Is Nothing Then .CompositeValidateSocialSecurityNoTextBox.Value = Nothing
                    If .ProformaYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .CompositeValidateSocialSecurityNoTextBox.Value = Nothing
                    If .ProformaYNAnswerIDComboBox.SelectedValue Is Nothing Then .CopyFromYNAnswerIDComboBox.SelectedValue = Nothing
                    If .ProformaYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .CopyFromYNAnswerIDComboBox.SelectedValue = Nothing
                    If .ProformaYNAnswerIDComboBox.SelectedValue Is Nothing Then .ValidateBirthDateDatePicker.Value = Nothing
                    If .ProformaYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .ValidateBirthDateDatePicker.Value = Nothing
                    If .ProformaYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .Proforma_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .ProformaYNAnswerIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(YNAnswer.Fields.ISYES) Else .Proforma_IsYes = False
                    Proforma_IsYes_TextChanged(sender, e)
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' The birth date counts in Main_IsValid only while Proforma_IsYes is set, and GetState
        ''' ignores it, so only the Save check is rerun.
        ''' </summary>
        Public Sub ValidateBirthDateDatePicker_ValueChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        #End Region 'Control Events
        #Region "Non-Control Events"
        ''' <summary>
        ''' Shows the source-return label as required while CopyFrom_IsYes is set; the copy-from
        ''' answer handler calls it after updating that flag.
        ''' </summary>
        Public Sub CopyFrom_IsYes_TextChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields

                    If .CopyFrom_IsYes Then
                        .FromTaxReturnIDComboBox_Label.Caption = "Which Tax Year?: *"
                    Else
                        .FromTaxReturnIDComboBox_Label.Caption = "Which Tax Year?: "
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Marks both validation labels together, because Main_IsValid requires the SSN and the
        ''' birth date under the same Proforma_IsYes condition.
        ''' </summary>
        Public Sub Proforma_IsYes_TextChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields

                    If .Proforma_IsYes Then
                        .CompositeValidateSocialSecurityNoTextBox_Label.Caption = "Validate Social Security No: *"
                    Else
                        .CompositeValidateSocialSecurityNoTextBox_Label.Caption = "Validate Social Security No: "
                    End If
                    If .Proforma_IsYes Then
                        .ValidateBirthDateDatePicker_Label.Caption = "Validate Date of Birth: *"
                    Else
                        .ValidateBirthDateDatePicker_Label.Caption = "Validate Date of Birth: "
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' The source return matters to Main_IsValid only while CopyFrom_IsYes is set, and GetState
        ''' does not read it, so only the Save check is rerun.
        ''' </summary>
        Public Sub FromTaxReturnIDComboBox_SelectedValueChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' A new tax year clears the SSN, copy-from, Proforma and birth-date answers, whatever the
        ''' new value is. After both permission passes, the screen's custom TaxYear method runs. A
        ''' result flagged IsScreenDataException is rethrown and aborts the screen; otherwise any
        ''' message the result carries is shown.
        ''' </summary>
        Public Sub TaxYearComboBox_SelectedValueChanged(
                sender As Object,
                e As EventArgs)
            Try
                With _cfg.Fields

                    If .TaxYearComboBox.SelectedValue Is Nothing Then .CompositeValidateSocialSecurityNoTextBox.Value = Nothing
                    If .TaxYearComboBox.SelectedValue IsNot Nothing Then .CompositeValidateSocialSecurityNoTextBox.Value = Nothing
                    If .TaxYearComboBox.SelectedValue Is Nothing Then .CopyFromYNAnswerIDComboBox.SelectedValue = Nothing
                    If .TaxYearComboBox.SelectedValue IsNot Nothing Then .CopyFromYNAnswerIDComboBox.SelectedValue = Nothing
                    If .TaxYearComboBox.SelectedValue Is Nothing Then .ProformaYNAnswerIDComboBox.SelectedValue = Nothing
                    If .TaxYearComboBox.SelectedValue IsNot Nothing Then .ProformaYNAnswerIDComboBox.SelectedValue = Nothing
                    If .TaxYearComboBox.SelectedValue Is Nothing Then .ValidateBirthDateDatePicker.Value = Nothing
                    If .TaxYearComboBox.SelectedValue IsNot Nothing Then .ValidateBirthDateDatePicker.Value = Nothing
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.FormsLogic)
                    RefreshState()
                    ' Runs after RefreshState, so the custom code sees the cleared answers and the
                    ' permissions for the new year.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.TaxYearComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        #End Region 'Non-Control Events
        #Region "State Change Methods"
        ''' <summary>
        ''' Holds the dirty value seen by the last Main_RefreshControlPermissions call.
        ''' </summary>
        Dim _lastIsDirty As Boolean
        ''' <summary>
        ''' Sets the modal permission layer of the two main buttons. Save gets Edit only when the
        ''' data is dirty and Main_IsValid passes; Cancel always gets Edit. Example: data that is
        ''' dirty while TaxYearComboBox is empty gives isValid_Main False, so Save gets NoEdit in
        ''' the modal layer.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(
                userInteractionType As UserInteractionType,
                Optional gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid_Main As Boolean = True
                If Not Main_IsValid() Then isValid_Main = False
                If isDirty <> _lastIsDirty Then _lastIsDirty = isDirty
                If isDirty AndAlso isValid_Main Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NoEdit
                End If
                If Not isDirty Then
                    ' With no changes, ResetCaption restores the button's own default caption.
                    .MainCancelButton.ResetCaption()
                Else
                    ' In WinForms captions the ampersand marks C as the access key, which matches
                    ' the Alt+C shortcut in KeyDown.
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            End With
        End Sub
        ''' <summary>
        ''' Returns False at the first missing required value. Client, country and tax year are
        ''' always required. The Proforma answer is required only when HasProforma is set, the
        ''' copy-from answer only when IsCopyFromRequired is set, the SSN and birth date only when
        ''' Proforma_IsYes is set, and the source return only when CopyFrom_IsYes is set. The
        ''' asterisks set by the label handlers follow these same conditions.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .ClientID Is Nothing Then Return False
                If .Proforma_IsYes AndAlso .CompositeValidateSocialSecurityNoTextBox.Value Is Nothing Then Return False
                If .IsCopyFromRequired AndAlso .CopyFromYNAnswerIDComboBox.SelectedValue Is Nothing Then Return False
                If .CountryIDComboBox.SelectedValue Is Nothing Then Return False
                If .HasProforma AndAlso .ProformaYNAnswerIDComboBox.SelectedValue Is Nothing Then Return False
                If .Proforma_IsYes AndAlso .ValidateBirthDateDatePicker.Value Is Nothing Then Return False
                If .CopyFrom_IsYes AndAlso .FromTaxReturnIDComboBox.SelectedValue Is Nothing Then Return False
                If .TaxYearComboBox.SelectedValue Is Nothing Then Return False
                Return True
            End With
        End Function
        ''' <summary>
        ''' Builds a State snapshot from the current fields; RefreshState only reads it. The first
        ''' and third arguments are opposites, TaxReturnID Is Nothing and TaxReturnID.HasValue. Each
        ''' answer or tax-year argument starts with 'SelectedValue Is Nothing OrElse', so
        ''' SelectedDataRow is read only when something is selected, and an empty selection makes
        ''' that argument True. The two HASPROFORMA-based arguments are therefore both True when no
        ''' tax year is selected. The last argument compares VersionNo with 2 through
        ''' GeneralHelpers.GreaterThan.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                    .TaxReturnID Is Nothing,
                    .CopyFromYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.CopyFromYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
                    .TaxReturnID.HasValue,
                    .ClientID Is Nothing,
                    .ProformaYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.ProformaYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
                    GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
                    .TaxYearComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.TaxYearComboBox.SelectedDataRow.Field(Of Boolean)(TaxYear_AddTaxReturnList.Fields.HASCOPYABLETAXRETURN), True),
                    .TaxYearComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.TaxYearComboBox.SelectedDataRow.Field(Of Boolean)(TaxYear_AddTaxReturnList.Fields.HASPROFORMA), True),
                    .TaxYearComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.TaxYearComboBox.SelectedDataRow.Field(Of Boolean)(TaxYear_AddTaxReturnList.Fields.HASPROFORMA), True),
                    GeneralHelpers.GreaterThan(.VersionNo, 2))
            End With
        End Function
        ''' <summary>
        ''' Rebuilds the State, resets the state permission of each of the eleven managed controls,
        ''' marks a control ReadOnly for each rule that holds, and then applies the result. Rules
        ''' here only ever assign ReadOnly, so a control with several rules is ReadOnly when any one
        ''' holds, and the order of the If lines does not matter. Controls are reset before any rule
        ''' runs, so the marks written here come from the current State.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields

                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .ClientIDSelector.ControlPermissions.ResetState()
                    .ClientIDSelector_Button.ControlPermissions.ResetState()
                    .CompositeValidateSocialSecurityNoTextBox.ControlPermissions.ResetState()
                    .ConsentYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .CopyFromYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .CountryIDComboBox.ControlPermissions.ResetState()
                    .ProformaYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .ValidateBirthDateDatePicker.ControlPermissions.ResetState()
                    .FromTaxReturnIDComboBox.ControlPermissions.ResetState()
                    .TaxYearComboBox.ControlPermissions.ResetState()
                    ' When State.Edit is True, the client selector and its button, SSN, copy-from,
                    ' source return, Proforma, tax year and birth date are all locked. Consent and
                    ' Country are limited only by their own rules.
                    If _currentState.Edit Then .ClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.Edit Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' TaxReturnStatusID_IsFinal appears for all eleven controls, Save included, so
                    ' a final return leaves none of them editable through this layer.
                    If _currentState.TaxReturnStatusID_IsFinal Then .ClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.Edit Then .CompositeValidateSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.ProformaYNAnswerID_IsNotYes Then .CompositeValidateSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .CompositeValidateSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.Add Then .ConsentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .ConsentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.VersionNo_GreaterThan2 Then .ConsentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.Edit Then .CopyFromYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .CopyFromYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxYear_HasNoCopyableTaxReturn Then .CopyFromYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' Proforma and copy-from are gated from opposite sides: TaxYear_HasProforma
                    ' locks the copy-from answer, and TaxYear_HasNoProforma locks the Proforma
                    ' answer.
                    If _currentState.TaxYear_HasProforma Then .CopyFromYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoClientID Then .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.CopyFromYNAnswerID_IsNotYes Then .FromTaxReturnIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.Edit Then .FromTaxReturnIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .FromTaxReturnIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.Edit Then .ProformaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .ProformaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxYear_HasNoProforma Then .ProformaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.Edit Then .TaxYearComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoClientID Then .TaxYearComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .TaxYearComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.Edit Then .ValidateBirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.ProformaYNAnswerID_IsNotYes Then .ValidateBirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .ValidateBirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' Applied only after every rule has run, so each control's final state
                    ' permission is applied once.
                    .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                    .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                    .CompositeValidateSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
                    .ConsentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CopyFromYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ProformaYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ValidateBirthDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .FromTaxReturnIDComboBox.ControlPermissions.ApplyPermissionType()
                    .TaxYearComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex as ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        #End Region 'State Change Methods
        #Region "Save/Delete"
        ''' <summary>
        ''' Runs the save steps in order and stops at the first refusal: the button must currently
        ''' be Edit, DataBinder.Main_PreSave must pass, and the custom pre-save must succeed. A
        ''' pre-save exception is logged, shown and also stops the save. On a successful Main_Save,
        ''' the dialog closes with OK when IsCloseOnSave is set; otherwise, unless IsResetOnSave is
        ''' set, the screen reloads. The custom post-save runs after every save attempt and receives
        ''' savedOK.
        ''' </summary>
        Public Sub MainSaveButton_Click(
                sender As Object,
                e As EventArgs)
            Dim savedOK As Boolean = True
            Dim postSaveOK As Boolean = True
            With _cfg.Fields
                'MainSave
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Edit Then Exit Sub
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    ' The message is built as the fixed lead-in, two line breaks, then the
                    ' exception text.
                    MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                    Exit Sub
                End Try
                savedOK = _cfg.DataBinder.Main_Save()
                If savedOK And postSaveOK Then
                    If _cfg.IsCloseOnSave Then
                        ' Setting DialogResult on a modal WinForms form closes it once this
                        ' handler returns.
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' Copying TaxReturnID into the spawn parameters before Refresh makes the
                        ' reload use the return now held in the fields.
                        _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                        _cfg.Refresh()
                    End If
                End If
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, savedOK)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    ' A post-save exception is only logged, and Exit Sub also skips the
                    ' reset-on-save reload below.
                    Exit Sub
                End Try
                ' The reset reload happens only after the post-save method has run. It leaves the
                ' spawn parameters as they were and only clears IsInitialised before Refresh.
                If savedOK And postSaveOK AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End With
        End Sub
        #End Region 'Save/Delete
        ''' <summary>
        ''' Closes the dialog with a Cancel result without reading the dirty flag; KeyDown calls it
        ''' for Alt+C.
        ''' </summary>
        Public Sub CancelButton_Click(
                sender As Object,
                e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub
    #End Region 'Methods
End Class
End Namespace
