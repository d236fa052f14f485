' Loads one self-employment expense record into the editor's controls, checks and saves the user's
' values, and deletes the record. RefreshControls clears the fields on first use and calls
' LoadScreenData, which puts the record's row in SCREENDATA.CacheItem. It then fills each control
' from that row when an ID exists, or from spawn parameters and lookup queries when the record is
' new. Main_PreSave checks the amount, Main_Save writes every control value back and stores the
' returned ID, and Delete removes the record by that ID. IsDirty is cleared after a refresh and
' after a successful save.
Imports RalnoRo.WinForms
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxSelfEmploymentExpense_NonUS.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Holds the field and control set, the spawn parameters and the status flags that every
        ''' method here reads and writes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean
        Public Sub New(ByVal configuration As Configuration)
            IsDirty = False
            _cfg = configuration
            IsDirty = False
        End Sub

#Region "Refresh Controls Methods"
        ''' <summary>
        ''' Throws ScreenDataException if the fetch fails or does not return exactly one row; the
        ''' second flag is True only for the row-count case. A Nothing ID clears CacheItem, which is
        ''' why every later CacheItem read is guarded by an ID check.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields
                If .TaxSelfEmploymentExpenseID IsNot Nothing Then
                    Dim cacheItem = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(.TaxSelfEmploymentExpenseID, Nothing)
                    If cacheItem.Success = False Then Throw New ScreenDataException(cacheItem, False, False)
                    If cacheItem.IsSingleRow = False Then Throw New ScreenDataException(cacheItem, True, False)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With
        End Sub
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Stays set while controls are filled, and is reset both on the abort exit and at
                ' the normal end.
                Settings.IsSuppressEvents = True

                ' On first use, all fields are cleared and the ID comes from the spawn parameters;
                ' a Nothing spawn ID means a new record.
                If _cfg.IsInitialised = False Then
                    .HasProformaData = False
                    .TaxReturnID = Nothing
                    .TaxSelfEmploymentExpenseID = Nothing
                    .ExpenseAmtTextBox.Value = Nothing
                    .ExpenseTypeIDComboBox.SelectedValue = Nothing
                    .OtherExpenseTextTextBox.Value = Nothing
                    .PriorYearExpenseAmtUSDTextBox.Value = Nothing
                    .IsOther = False
                    .TaxReturnStatusID_IsFinal = False
                    .TaxSelfEmploymentIDComboBox.SelectedValue = Nothing
                    .CurrencyIDComboBox.SelectedValue = Nothing
                    .TaxSelfEmploymentExpenseID = _cfg.SpawnParameters.TaxSelfEmploymentExpenseID
                End If

                LoadScreenData()

                ' Leaves before anything reads CacheItem, clearing suppression first so it is not
                ' left on.
                If _cfg.IsAbortAndClose Then
                    Settings.IsSuppressEvents = False ' MUST have
                    Exit Sub
                End If

                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxSelfEmploymentExpense.Fields.HASPROFORMADATA, True)
                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.TAXRETURNID, True)
                ' For a new record the tax return comes from the spawn parameters only before
                ' initialisation, so a later refresh keeps the value already set.
                If .TaxSelfEmploymentExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .ExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxSelfEmploymentExpense.Fields.EXPENSEAMT, True)

                ' The lookup list is loaded and the combo initialised before SelectedValue is set,
                ' so the selected ID has a list to match against.
                SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType.Get(Nothing, Nothing, True, Nothing)
                If SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM, False, False)
                .ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, Silos.ExpenseType.Fields.EXPENSETYPEID, Silos.ExpenseType.Fields.EXPENSETYPENAME)
                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .ExpenseTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.EXPENSETYPEID, True)
                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .OtherExpenseTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxSelfEmploymentExpense.Fields.OTHEREXPENSETEXT, True)
                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .PriorYearExpenseAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxSelfEmploymentExpense.Fields.PRIORYEAREXPENSEAMTUSD, True)
                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxSelfEmploymentExpense.Fields.ISOTHER, True)
                ' A new record takes IsOther from the selected expense type's own ISOTHER flag; an
                ' existing record uses its stored flag. The caption gets an asterisk when IsOther
                ' is True.
                If .TaxSelfEmploymentExpenseID Is Nothing AndAlso
                   .ExpenseTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .IsOther = RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue, Nothing, False, Nothing).GetSingleValue(Of Boolean)(Silos.ExpenseType.Fields.ISOTHER, True)
                End If
                If .IsOther Then
                    .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
                Else
                    .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
                End If


                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxSelfEmploymentExpense.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                ' A new record reads the final-status flag from its tax return, if one is known.
                If .TaxSelfEmploymentExpenseID Is Nothing AndAlso
                   .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If

                ' The self-employment combo gets Full permission and that tax return's list only
                ' when a tax return is known; otherwise it is hidden and has no list loaded.
                If .TaxReturnID IsNot Nothing Then
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
                    SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.Get(.TaxReturnID, Nothing, True, False, Nothing)
                    If SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM, False, False)
                    .TaxSelfEmploymentIDComboBox.Initialize(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Data, Silos.TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID, Silos.TaxSelfEmployment_NonUSSimpleList.Fields.BUSINESSFULLNAME)
                Else
                    .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .TaxSelfEmploymentIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTID, True)
                If .TaxSelfEmploymentExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxSelfEmploymentIDComboBox.SelectedValue = _cfg.SpawnParameters.TaxSelfEmploymentID

                .CurrencyIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
                SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
                If SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
                .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Silos.Currency.Fields.CURRENCYID, Silos.Currency.Fields.CURRENCYCODE)
                If .TaxSelfEmploymentExpenseID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxSelfEmploymentExpense.Fields.CURRENCYID, True)
                ' A new record takes its default currency from the chosen self-employment entry:
                ' if that entry's row has CURRENCYID 5, the currency combo selects 5.
                If .TaxSelfEmploymentExpenseID Is Nothing AndAlso .TaxSelfEmploymentIDComboBox.SelectedValue IsNot Nothing Then
                    .CurrencyIDComboBox.SelectedValue = RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.Get(Nothing, .TaxSelfEmploymentIDComboBox.SelectedValue, False, False, Nothing).GetSingleValue(Of Integer?)(Silos.TaxSelfEmployment_NonUSSimpleList.Fields.CURRENCYID, True)
                End If

                Settings.IsSuppressEvents = False ' MUST have
                ' Cleared last so the values loaded above are not counted as user edits.
                IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Has no body, so calling it changes nothing.
        ''' </summary>
        Public Sub SetControlInitialValues()

        End Sub
#End Region

#Region "Save Methods"
        ''' <summary>
        ''' Returns False and shows every message at once when any check fails. For example, with
        ''' MinValue 0 and Value -10, the message is "* Expense Amt is less than the minimum value
        ''' (0)". A Nothing amount skips the check.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim errorList As New List(Of String)

            With _cfg.Fields
                If .ExpenseAmtTextBox.Value IsNot Nothing AndAlso .ExpenseAmtTextBox.Value < .ExpenseAmtTextBox.MinValue Then
                    errorList.Add($"* Expense Amt is less than the minimum value ({.ExpenseAmtTextBox.MinValue})")
                End If
            End With

            If errorList.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errorList), False)
            End If

            Return errorList.Count = 0 ' Return Status
        End Function

        Public Function Main_Save() As Boolean ' Returns true if successful

            With _cfg.Fields
                ' A Nothing TaxSelfEmploymentExpenseID is passed for a new record; the current
                ' control values are sent as they stand.
                Dim procResult = RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUS.Save(.TaxSelfEmploymentExpenseID, .TaxReturnID, .TaxSelfEmploymentIDComboBox.SelectedValue, .ExpenseTypeIDComboBox.SelectedValue, .OtherExpenseTextTextBox.Value, .CurrencyIDComboBox.SelectedValue, .ExpenseAmtTextBox.Value, Nothing, Nothing)
                If procResult.Success Then
                    ' A later Main_Save or Delete then uses this returned ID.
                    .TaxSelfEmploymentExpenseID = procResult.ReturnValue ' This is key for first time save through
                    IsDirty = False ' MUST have
                Else
                    ' Only failures that are not validation failures are logged, but the user
                    ' message is shown in both cases.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success
            End With

        End Function
#End Region

#Region "Delete Methods"
        ''' <summary>
        ''' Deletes the row whose ID is in the fields. On failure it logs non-validation errors,
        ''' shows the user message and returns False.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim procResult = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Delete(_cfg.Fields.TaxSelfEmploymentExpenseID, Nothing, Nothing)
            If procResult.Success = False Then
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If
            Return True
        End Function
#End Region


    End Class

End Namespace
