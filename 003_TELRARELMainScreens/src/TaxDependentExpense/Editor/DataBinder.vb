' Binds one tax dependent expense record to the editor's fields and controls. RefreshControls
' blanks the fields on first load, fetches the record through LoadScreenData, then fills the
' amount, dependent, provider and currency controls. When there is no record ID yet, it takes
' defaults from the spawn parameters, the tax return and the chosen provider. Main_PreSave checks
' the amount before Main_Save writes the row and keeps the returned ID, and Delete removes the row
' by that ID. State is shared through _cfg.Fields, the SCREENDATA cache items and IsDirty.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace TaxDependentExpense.Editor
Public Class DataBinder
    ''' <summary>
    ''' Configuration given at construction; its Fields, SpawnParameters and flags are read and
    ''' written by the load, save and delete methods.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after a refresh that completes and after a successful save; no code in this class
    ''' sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Puts the row for the current ID into SCREENDATA.CacheItem. A failed fetch, or a result that
    ''' IsSingleRow rejects, throws ScreenDataException, with the second form passing True. With no
    ''' ID the cache item is cleared, which is why later reads from it are guarded by the ID check.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxDependentExpenseID IsNot Nothing Then
                Dim cacheItem = RENNONOR.DataLayer.TaxDependentExpense.Get(.TaxDependentExpenseID)
                If Not cacheItem.Success Then
                    Throw New Structures.ScreenDataException(cacheItem)
                ElseIf Not cacheItem.IsSingleRow Then
                    Throw New Structures.ScreenDataException(cacheItem, True)
                End If
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
    ''' <summary>
    ''' Events stay suppressed for the whole refresh and are switched back on in the Finally block,
    ''' even when a data fetch throws.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try

            ' BEGIN YOUR INITIAL DEFAULTS HERE! (for all data controls)
            If Not _cfg.IsInitialised Then
                ' Runs only before initialisation. Every bound field is blanked first and the ID
                ' is then taken from the spawn parameters, so that assignment must stay after the
                ' blanking.
                .TaxDependentExpenseFullName = Nothing
                .TaxDependentExpenseID = Nothing
                .TaxReturnID = Nothing
                .ExpenseAmtTextBox.Value = Nothing
                .TaxReturnStatusID_IsFinal = False
                .TaxDependentIDComboBox.SelectedValue = Nothing
                .TaxDependentProviderIDComboBox.SelectedValue = Nothing
                .PrevCurrencyID = Nothing
                .CurrencyIDComboBox.SelectedValue = Nothing
                .TaxDependentExpenseID = _cfg.SpawnParameters.TaxDependentExpenseID
            End If

            'BEGIN YOUR SCREEN LOAD (OF CONTROL DATA) HERE!
            LoadScreenData()
            ' The abort path returns inside the Try, so IsDirty keeps its prior value instead of
            ' being cleared below.
            If (_cfg.IsAbortAndClose) Then
                WFSV.IsSuppressEvents = False
                Return
            End If
            ' Each read from the cache item is guarded by the ID, because LoadScreenData leaves it
            ' Nothing for a new record.
            If .TaxDependentExpenseID IsNot Nothing Then .TaxDependentExpenseFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxDependentExpense.Fields.TAXDEPENDENTEXPENSEFULLNAME)
            If .TaxDependentExpenseID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxDependentExpense.Fields.TAXRETURNID)
            ' A new record takes its tax return from the spawn parameters only on first load, so a
            ' later refresh keeps the value already in the fields.
            If .TaxDependentExpenseID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            If .TaxDependentExpenseID IsNot Nothing Then .ExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxDependentExpense.Fields.EXPENSEAMT)
            If .TaxDependentExpenseID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxDependentExpense.Fields.TAXRETURNSTATUSID_ISFINAL)
            ' A new record has no stored finality flag, so it is read from the tax return instead;
            ' with neither an ID nor a return, the flag keeps its current value.
            If .TaxDependentExpenseID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)

            ' The dependent list is fetched per tax return. Without a return the combo is disabled
            ' and not initialised, though an existing record still sets its selected value below.
            If .TaxReturnID IsNot Nothing Then
                .TaxDependentIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                SCREENDATA.TaxDependentIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxDependent_SimpleList.Get(.TaxReturnID)
                If Not SCREENDATA.TaxDependentIDComboBox_CACHEITEM.Success Then
                    Throw New Structures.ScreenDataException(SCREENDATA.TaxDependentIDComboBox_CACHEITEM)
                End If
                .TaxDependentIDComboBox.Initialize(SCREENDATA.TaxDependentIDComboBox_CACHEITEM.Data, Silos.TaxDependent_SimpleList.Fields.TAXDEPENDENTID, Silos.TaxDependent_SimpleList.Fields.DEPENDENTFULLNAME)
            Else
                .TaxDependentIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            If (.TaxDependentExpenseID IsNot Nothing) Then .TaxDependentIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxDependentExpense.Fields.TAXDEPENDENTID)
            ' Same pattern as the dependent combo, with the provider list fetched per tax return.
            If .TaxReturnID IsNot Nothing Then
                .TaxDependentProviderIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxDependentProvider_SimpleList.Get(.TaxReturnID)
                If Not SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM.Success Then
                    Throw New Structures.ScreenDataException(SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM)
                End If
                .TaxDependentProviderIDComboBox.Initialize(SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM.Data, Silos.TaxDependentProvider_SimpleList.Fields.TAXDEPENDENTPROVIDERID, Silos.TaxDependentProvider_SimpleList.Fields.TAXDEPENDENTPROVIDERFULLNAME)
            Else
                .TaxDependentProviderIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            If (.TaxDependentExpenseID IsNot Nothing) Then .TaxDependentProviderIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxDependentExpense.Fields.TAXDEPENDENTPROVIDERID)
            ' PrevCurrencyID holds the stored currency for an existing record, or the selected
            ' provider's default currency for a new one.
            If .TaxDependentExpenseID IsNot Nothing Then .PrevCurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxDependentExpense.Fields.CURRENCYID)
            If .TaxDependentExpenseID Is Nothing AndAlso .TaxDependentProviderIDComboBox.SelectedValue IsNot Nothing Then .PrevCurrencyID = RENNONOR.DataLayer.TaxDependentProvider.Get(.TaxDependentProviderIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.TaxDependentProvider.Fields.DEFAULTCURRENCYID)
            'combo
            .CurrencyIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ' The currency list does not depend on the tax return, so it is fetched and the combo
            ' made editable on every refresh.
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get()
            If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
            End If
            .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Silos.Currency.Fields.CURRENCYID, Silos.Currency.Fields.CURRENCYCODE)
            If (.TaxDependentExpenseID IsNot Nothing) Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxDependentExpense.Fields.CURRENCYID)
            ' A new record defaults its currency to the selected provider's DEFAULTCURRENCYID, the
            ' same value given to PrevCurrencyID above.
            If .TaxDependentExpenseID Is Nothing AndAlso .TaxDependentProviderIDComboBox.SelectedValue IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = RENNONOR.DataLayer.TaxDependentProvider.Get(.TaxDependentProviderIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.TaxDependentProvider.Fields.DEFAULTCURRENCYID)

            Finally
                WFSV.IsSuppressEvents = False
            End Try
            ' Reached only when the refresh completes; control changes made while loading
            ' therefore do not leave the screen dirty.
            IsDirty = False
        End With
    End Sub
    Public Sub SetControlInitialValues()
    End Sub
    Public Function GetScreenSubTitle() As String
        ' Returns the name read during refresh, which is Nothing for a new record.
        Return _cfg.Fields.TaxDependentExpenseFullName
    End Function
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim ValidationErrs As New List(Of String)()
            ' The check is skipped when the box is empty. For example, with a MinValue of 0 and a
            ' value of -5, the message names the minimum 0 and saving is refused.
            If .ExpenseAmtTextBox.Value IsNot Nothing AndAlso .ExpenseAmtTextBox.Value < .ExpenseAmtTextBox.MinValue Then ValidationErrs.Add($"* Expense Amt is less than the minimum value ({.ExpenseAmtTextBox.MinValue})")
            If ValidationErrs.Count > 0 Then
                ' All messages are joined with new lines and shown in one box.
                MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, ValidationErrs))
            End If
            Return (ValidationErrs.Count = 0)
        End With
    End Function
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim pr As ProcResult
            ' The ID is Nothing for a new record. The argument order is provider, dependent,
            ' currency, then amount.
            pr = RENNONOR.DataLayer.TaxDependentExpense.Save(.TaxDependentExpenseID, .TaxDependentProviderIDComboBox.SelectedValue, .TaxDependentIDComboBox.SelectedValue, .CurrencyIDComboBox.SelectedValue, .ExpenseAmtTextBox.Value)
            If pr.Success Then
                ' For a new record the returned value becomes the ID, so later saves and Delete
                ' work on the same row.
                .TaxDependentExpenseID = pr.ReturnValue
                IsDirty = False
            Else
                ' Only errors that are not validation errors are logged, but the user sees a
                ' message for every failure.
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                Call MessageBoxHelper.ShowOK(pr.UserErrorMessage())
            End If
            ' Set after both success and failure, so _cfg always reflects the last save attempt.
            _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
            Return pr.Success
        End With
    End Function

    Public Function Delete() As Boolean
        With _cfg.Fields
            Dim pr As ProcResult
            ' Deletes by the current ID. On failure it logs and shows the message the same way
            ' Main_Save does.
            pr = RENNONOR.DataLayer.TaxDependentExpense.Delete(.TaxDependentExpenseID)
            If pr.Success Then
                Return True
            Else
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                Call MessageBoxHelper.ShowOK(pr.UserErrorMessage())
                Return False
            End If
        End With
    End Function
End Class
End Namespace
