' Drives an editor dialog for one self-employment expense record tied to a tax return, with an
' amount, expense type, optional other-expense description, business and currency. Control-change
' handlers mark the shared data binder dirty and recompute the Save, Cancel and Delete permissions
' from dirtiness and from Main_IsValid. RefreshState separately builds a State from the current
' field values and disables input controls for edit mode, proforma data or a final tax return.
' Each control's permission is kept in separate layers (dependency, modal and state), and
' RefreshState resets then reapplies the state layer. The key handler, the control handlers and
' RefreshState send exceptions to the configuration's abort flag and raise the screen critical
' error in Finally; the button handlers have no such guard.
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Main
Imports TELRAREL.Common.Helpers

Namespace TaxSelfEmploymentExpense_NonUS.Editor

    ''' <summary>
    ''' Every member reaches fields, the data binder, the dialog form and the screen through one
    ''' Configuration object. The class itself keeps only two pieces of state: the last dirty flag
    ''' and the last computed State.
    ''' </summary>
    Public Class BusinessLogic

#Region " THREADED Variables "


#End Region

#Region " Constructor "

        ''' <summary>
        ''' Assigned once in the constructor and shared by every handler. Its Fields, DataBinder,
        ''' DialogForm, SpawnParameters and abort flag are the screen's whole working state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' F7 and F8 move focus through SelectNextControl from the active control, passing False
        ''' and True. F12 and F11 only highlight Save and Cancel. Alt+S and Alt+C act only when that
        ''' button's current permission is Enabled. In that case they select the button and call its
        ''' click handler with Nothing arguments, which works because those handlers never read
        ''' sender or e.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try

                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        With .Fields.MainSaveButton
                            If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                _cfg.Fields.MainSaveButton.Select()
                                ' MainSaveButton_Click repeats the Enabled check itself, so
                                ' calling it from here or from a real click behaves the same way.
                                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End With
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        With .Fields.MainCancelButton
                            If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                _cfg.Fields.MainCancelButton.Select()
                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End With
                    End If
                End With

            Catch ex As Structures.ScreenDataException
                ' A ScreenDataException carries its parameter text and user-facing message through
                ' to the abort call. Any other exception is recorded with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' This checks the shared abort flag and does not check whether this call set it. A
                ' flag left set by an earlier failure therefore raises the critical error again
                ' here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#Region " Control Events "

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Runs when the tax return changes. It reloads the list of businesses for that return
            ' and rereads whether the return is final. It does not call RefreshState, so the
            ' state-based locks built from IsFinal are not reapplied here.
            Try
                With _cfg.Fields
                    ' The selection is cleared first so that a business chosen under the previous
                    ' return cannot stay selected against the new one.
                    .TaxSelfEmploymentIDComboBox.SelectedValue = Nothing

                    If .TaxReturnID.HasValue Then
                        ' The business combo is enabled only through the dependency layer. With no
                        ' return ID it is disabled below, whatever the other layers say.
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                        With Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList
                            ' The query is filtered by tax return ID, and the result is stored in
                            ' SCREENDATA so the combo's data source stays reachable. An
                            ' unsuccessful result is wrapped in a ScreenDataException and thrown,
                            ' which the catch below turns into an abort.
                            SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = .Get(_cfg.Fields.TaxReturnID, Nothing, True, False, Nothing)
                            If Not SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Success Then
                                Throw New Structures.ScreenDataException(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM)
                            End If

                            ' The suppress flag is raised only for the duration of Initialize and
                            ' lowered straight after it. Initialize gets the business ID column
                            ' and the business-name column from the loaded list.
                            WFSV.IsSuppressEvents = True
                            _cfg.Fields.TaxSelfEmploymentIDComboBox.Initialize(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Data, TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID, TaxSelfEmployment_NonUSSimpleList.Fields.BUSINESSFULLNAME)
                            WFSV.IsSuppressEvents = False
                        End With
                    Else
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                    End If

                    If .TaxReturnID.HasValue Then

                        ' The return's final-status flag is read as a single Boolean. GetState
                        ' later uses it to lock the amount, type, description, business, currency,
                        ' Save and Delete controls.
                        .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TAXRETURNSTATUSID_ISFINAL)
                    Else
                        .TaxReturnStatusID_IsFinal = False
                    End If

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub ExpenseAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Any edit of the amount marks the record dirty and reruns the modal permission rules,
            ' so Save appears as soon as the form becomes valid.
            Try
                With _cfg.Fields

                    '''''''''''''''''''''''''''''''''''''''''''''''
                    '   Rule: set control to "Changed"
                    '''''''''''''''''''''''''''''''''''''''''''''''
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub ExpenseTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Changing the expense type clears the other-expense text, recomputes IsOther from the
            ' ExpenseType table and relabels the description. Among the control handlers, it is
            ' the only one that also reruns RefreshState.
            Try
                With _cfg.Fields

                    ' These two tests together cover every case, so the description is cleared on
                    ' any type change, including when the type is cleared.
                    If Me._cfg.Fields.ExpenseTypeIDComboBox.SelectedValue Is Nothing Then
                        Me._cfg.Fields.OtherExpenseTextTextBox.Value = Nothing
                    End If
                    If Not _cfg.Fields.ExpenseTypeIDComboBox.SelectedValue Is Nothing Then
                        Me._cfg.Fields.OtherExpenseTextTextBox.Value = Nothing
                    End If

                    ' IsOther comes from the selected type's ISOTHER column. With no selection it
                    ' falls back to False, so the description is then not required.
                    If .ExpenseTypeIDComboBox.SelectedValue.HasValue Then
                        .IsOther = RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue, Nothing, False, Nothing).GetSingleValue(Of Boolean)(ExpenseType.Fields.ISOTHER)
                    Else
                        .IsOther = False
                    End If

                    ' Called directly rather than through an event, so the required-field marker
                    ' on the label updates immediately.
                    IsOther_TextChanged(sender, e)

                    '''''''''''''''''''''''''''''''''''''''''''''''
                    '   Rule: set control to "Changed"
                    '''''''''''''''''''''''''''''''''''''''''''''''
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing)

                    ' RefreshState is needed here because the ExpenseTypeID_IsNotOther state
                    ' depends on the selected type. Without it, the description box would keep the
                    ' lock chosen for the previous type.
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub OtherExpenseTextTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    '''''''''''''''''''''''''''''''''''''''''''''''
                    '   Rule: set control to "Changed"
                    '''''''''''''''''''''''''''''''''''''''''''''''
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub IsOther_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The asterisk marks the description as required. This mirrors Main_IsValid, which
            ' rejects a missing description only when IsOther is True.
            Try
                With _cfg.Fields
                    If .IsOther Then
                        .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
                    Else
                        .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
                    End If

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub TaxSelfEmploymentIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Picking a business defaults the currency to that business's CURRENCYID. The lookup
            ' passes Nothing for the tax return and filters by the selected business ID. Clearing
            ' the business also clears the currency.
            Try
                With _cfg.Fields

                    If .TaxSelfEmploymentIDComboBox.SelectedValue.HasValue Then
                        .CurrencyIDComboBox.SelectedValue = RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.Get(Nothing, .TaxSelfEmploymentIDComboBox.SelectedValue, False, False, Nothing).GetSingleValue(Of Integer?)(TaxSelfEmployment_NonUSSimpleList.Fields.CURRENCYID)
                    Else
                        .CurrencyIDComboBox.SelectedValue = Nothing
                    End If

                    '''''''''''''''''''''''''''''''''''''''''''''''
                    '   Rule: set control to "Changed"
                    '''''''''''''''''''''''''''''''''''''''''''''''
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub CurrencyIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' A currency change only marks the record dirty and refreshes the modal permissions.
            Try
                With _cfg.Fields

                    '''''''''''''''''''''''''''''''''''''''''''''''
                    '   Rule: set control to "Changed"
                    '''''''''''''''''''''''''''''''''''''''''''''''
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#End Region

        ''' <summary>
        ''' Holds the dirty value seen by the last permission refresh. Nothing converts to False for
        ''' a Boolean, so it starts as False.
        ''' </summary>
        Private isDirtyLast As Boolean = Nothing

#Region " Permissions "

        '*******************************************************************************************
        '*******************************************************************************************
        Public Overloads Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType,
                                                            Optional ByVal gridName As String = Nothing)
            ' Sets only the modal permission layer of Save, Cancel and Delete, and calls no
            ' ApplyPermissionType itself. Both parameters are ignored. All event handlers pass
            ' Nothing.
            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                '''''''''''''''''''''''''''''''''''''''''''''''
                '   Rule: set related controls
                '''''''''''''''''''''''''''''''''''''''''''''''
                If Not Main_IsValid() Then
                    isValid = False
                End If

                '''''''''''''''''''''''''''''''''''''''''''''''
                '   Rule: set control to "Changed"
                '''''''''''''''''''''''''''''''''''''''''''''''
                If isDirty <> isDirtyLast Then
                    isDirtyLast = isDirty
                End If

                '''''''''''''''''''''''''''''''''''''''''''''''
                '   Rule: sets control to "Enabled"
                '''''''''''''''''''''''''''''''''''''''''''''''
                If isDirty AndAlso isValid Then
                    ' Save is hidden, not just disabled, unless the record is both dirty and
                    ' valid. For example, a dirty form with no currency makes Main_IsValid return
                    ' False, so Save is hidden.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                '''''''''''''''''''''''''''''''''''''''''''''''
                '   Rule: set control to "Changed"
                '''''''''''''''''''''''''''''''''''''''''''''''
                If Not isDirty Then
                    ' While the record is clean, Cancel shows its default caption. Once dirty it
                    ' reads "&Cancel", where the ampersand marks C as the access key.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                '''''''''''''''''''''''''''''''''''''''''''''''
                '   Rule: sets control to "Enabled"
                '''''''''''''''''''''''''''''''''''''''''''''''
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                '''''''''''''''''''''''''''''''''''''''''''''''
                '   Rule: sets control to "Enabled"
                '''''''''''''''''''''''''''''''''''''''''''''''
                If .TaxSelfEmploymentExpenseID.HasValue Then
                    ' Delete is offered only for a record that already exists, which means it has
                    ' a TaxSelfEmploymentExpenseID.
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

            End With

        End Sub

        ''' <summary>
        ''' The checks run in order and return False at the first failure. For example, with a
        ''' return, an amount and an Other type selected but no description, the check at IsOther
        ''' fails. The business and currency are then never examined.
        ''' </summary>
        Public Overloads Function Main_IsValid() As Boolean
            With _cfg.Fields

                ' Nullable fields are tested both for Nothing and for HasValue, so an empty
                ' nullable counts as missing.
                If Me._cfg.Fields.TaxReturnID Is Nothing OrElse Not Me._cfg.Fields.TaxReturnID.HasValue Then
                    Return False
                End If

                If Me._cfg.Fields.ExpenseAmtTextBox.Value Is Nothing Then
                    Return False
                End If

                If Me._cfg.Fields.ExpenseTypeIDComboBox.SelectedValue Is Nothing OrElse Not Me._cfg.Fields.ExpenseTypeIDComboBox.SelectedValue.HasValue Then
                    Return False
                End If

                ' The description is required only when the selected type is Other. Otherwise its
                ' value is not examined at all.
                If Me._cfg.Fields.IsOther Then
                    If Me._cfg.Fields.OtherExpenseTextTextBox.Value Is Nothing Then
                        Return False
                    End If
                End If

                If Me._cfg.Fields.TaxSelfEmploymentIDComboBox.SelectedValue Is Nothing OrElse Not _cfg.Fields.TaxSelfEmploymentIDComboBox.SelectedValue.HasValue Then
                    Return False
                End If

                If Me._cfg.Fields.CurrencyIDComboBox.SelectedValue Is Nothing OrElse Not _cfg.Fields.CurrencyIDComboBox.SelectedValue.HasValue Then
                    Return False
                End If

                Return True

            End With

        End Function

#End Region

#Region " STATES "


        ''' <summary>
        ''' Exposes the State computed by the most recent RefreshState. It is Nothing until
        ''' RefreshState has run once.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property
        Private _currentState As State

        ''' <summary>
        ''' Builds State from five flags in order. New means no record ID and Edit means an ID is
        ''' present. The not-other flag is set when no type is selected or the selected row's
        ''' ISOTHER is not matched to True. The last two are HasProformaData and IsFinal, each
        ''' matched to True. OrElse short-circuits, so SelectedDataRow is never read when no type is
        ''' selected. Example: a new record with a type whose ISOTHER is False gives New True, Edit
        ''' False and not-other True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .TaxSelfEmploymentExpenseID.HasValue, .TaxSelfEmploymentExpenseID.HasValue, Not .ExpenseTypeIDComboBox.SelectedValue.HasValue OrElse Not (Helpers.GeneralHelpers.ExactMatch(.ExpenseTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ExpenseType.Fields.ISOTHER), True)), Helpers.GeneralHelpers.ExactMatch(.HasProformaData, True), Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' First resets all seven state layers so that no lock from an earlier state survives. The
        ''' rules then only ever set Disabled, so any one matching condition disables a control.
        ''' Finally each control's combined permission is applied. Example: editing an existing,
        ''' non-final record without proforma data leaves the amount and currency editable but locks
        ''' the type, description and business.
        ''' </summary>
        Public Overloads Sub RefreshState()
            Try
                With _cfg.Fields

                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .ExpenseAmtTextBox.ControlPermissions.ResetState()
                    .ExpenseTypeIDComboBox.ControlPermissions.ResetState()
                    .OtherExpenseTextTextBox.ControlPermissions.ResetState()
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.ResetState()
                    .CurrencyIDComboBox.ControlPermissions.ResetState()

                    ' The final-status flag is the only rule that touches the currency and amount
                    ' controls. For a non-final return they stay editable in both new and edit
                    ' modes.
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .ExpenseAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' In edit mode the expense type, description and business are locked, so an
                    ' existing record keeps those values.
                    If _currentState.Edit Then
                        .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.HasProformaData Then
                        .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.Edit Then
                        .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' The description box is locked whenever the type is missing or not Other.
                    ' This matches the required-field label and the validation rule.
                    If _currentState.ExpenseTypeID_IsNotOther Then
                        .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.HasProformaData Then
                        .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.Edit Then
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.HasProformaData Then
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .TaxSelfEmploymentIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' A final return also locks Save and Delete. Those two buttons are reset above
                    ' but have no other state rule.
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                        .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If


                    ' Apply is called only after every rule has run, so each control receives the
                    ' combined result of all its layers in a single step.
                    .ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " Button Handlers "

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' screenState starts True and is not changed in this method, so the outcome rests on
            ' PreSave and on isValid. Main_Save runs only if Main_PreSave returns True. Exceptions
            ' are not caught here and reach whoever called the handler.
            Dim screenState As Boolean = True

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If _cfg.DataBinder.Main_PreSave() Then
                        Dim isValid As Boolean = _cfg.DataBinder.Main_Save()

                        If isValid And screenState Then
                            ' With close-on-save, the dialog result is set to OK and the form is
                            ' not reloaded by this block.
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                            Else

                                ' When neither close-on-save nor reset-on-save applies, the screen
                                ' reloads the same record. It clears IsInitialised, passes the
                                ' current expense ID as the spawn parameter and refreshes.
                                If Not _cfg.IsResetOnSave Then

                                    _cfg.IsInitialised = False
                                    _cfg.SpawnParameters.TaxSelfEmploymentExpenseID = .TaxSelfEmploymentExpenseID

                                    _cfg.Refresh()
                                End If
                            End If
                        End If

                        ' Reset-on-save refreshes without setting a spawn ID. If close-on-save and
                        ' reset-on-save are both set, the OK result is set and this refresh still
                        ' runs.
                        If isValid And screenState Then
                            If _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                End If

            End With

        End Sub

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Closes the dialog with a Cancel result and does not check whether the record is
            ' dirty.
            With _cfg.Fields

                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

        '*******************************************************************************************
        '*******************************************************************************************
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            ' Deletes only after the user answers Yes. The dialog result becomes OK only when
            ' DataBinder.Delete reports success. A refusal or a failed delete leaves the dialog
            ' unchanged.
            With _cfg.Fields
                Dim deleteMessage As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?")

                If deleteMessage = DialogResult.Yes Then
                    If _cfg.DataBinder.Delete Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    End If

                End If
            End With
        End Sub

#End Region

    End Class

End Namespace
