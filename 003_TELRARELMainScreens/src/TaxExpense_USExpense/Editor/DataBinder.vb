' Moves a TaxExpense record between the data layer and the editor's fields. RefreshControls calls
' LoadScreenData to put the record named by Fields.TaxExpenseID into SCREENDATA.CacheItem. It then
' fills each field from that row for an existing record, or from defaults and lookups for a new
' one, and loads the expense-type list for the current category. Main_PreSave checks entries,
' Main_Save writes them and keeps the returned ID, and Delete removes the record.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxExpense_USExpense.Editor
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after a load or a successful save; Configuration.Refresh reloads the controls while
    ''' it is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' A missing TaxExpenseID means a new record, so the cache is cleared rather than read. A
    ''' failed read, or a result that is not a single row, throws ScreenDataException; the second
    ''' case passes the extra True flag.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields

        If .TaxExpenseID IsNot Nothing Then
          Dim loadedItem As CacheItem = RENNONOR.DataLayer.TaxExpense.Get(.TaxExpenseID)
          If Not loadedItem.Success Then
            Throw New ScreenDataException(loadedItem)
          ElseIf Not loadedItem.IsSingleRow Then
            Throw New ScreenDataException(loadedItem, True)
          End If
          SCREENDATA.CacheItem = loadedItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        ' Events stay suppressed while fields are assigned in code and are switched back on before
        ' both normal exits.
        WFSV.IsSuppressEvents = True

        ' First pass only: every field is cleared and the record ID is taken from the spawn
        ' parameters; later refreshes keep the current IDs and reload the same record.
        If _cfg.IsInitialised = False Then
          .CurrencyID = Nothing
          .ExpenseCategoryID = Nothing
          .HasProformaData = False
          .TaxExpenseID = Nothing
          .TaxReturnID = Nothing
          .ExpenseAmtTextBox.Value = Nothing
          .OtherExpenseTextTextBox.Value = Nothing
          .PriorYearExpenseAmtUSDTextBox.Value = Nothing
          .TaxReturnStatusID_IsFinal = False
          .CurrencyCodeTextBox.Value = Nothing
          .ExpenseTypeIDComboBox.SelectedValue = Nothing
          .IsOther = False

          .TaxExpenseID = _cfg.SpawnParameters.TaxExpenseID
        End If

        LoadScreenData()

        ' Leaves without touching any field if the configuration has been flagged to abort.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each field is read from the loaded row when a record exists. Defaults apply only to a
        ' new record on the first pass: CurrencyID 1, ExpenseCategoryID 1 and TaxReturnID from the
        ' spawn parameters. The final flag and the currency code are then looked up from those
        ' IDs. On a later refresh of a still-unsaved record, the default lines do nothing, so the
        ' earlier values stay.
        If .TaxExpenseID IsNot Nothing Then .CurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxExpense.Fields.CURRENCYID)
        If .TaxExpenseID Is Nothing AndAlso _cfg.IsInitialised = False Then .CurrencyID = 1
        If .TaxExpenseID IsNot Nothing Then .ExpenseCategoryID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxExpense.Fields.EXPENSECATEGORYID)
        If .TaxExpenseID Is Nothing AndAlso _cfg.IsInitialised = False Then .ExpenseCategoryID = 1
        If .TaxExpenseID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxExpense.Fields.HASPROFORMADATA)
        If .TaxExpenseID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxExpense.Fields.TAXRETURNID)
        If .TaxExpenseID Is Nothing AndAlso _cfg.IsInitialised = False Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        If .TaxExpenseID IsNot Nothing Then .ExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxExpense.Fields.EXPENSEAMT)
        If .TaxExpenseID IsNot Nothing Then .OtherExpenseTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxExpense.Fields.OTHEREXPENSETEXT)
        If .TaxExpenseID IsNot Nothing Then .PriorYearExpenseAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxExpense.Fields.PRIORYEAREXPENSEAMTUSD)
        If .TaxExpenseID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxExpense.Fields.TAXRETURNSTATUSID_ISFINAL)
        If .TaxExpenseID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
        If .TaxExpenseID IsNot Nothing Then .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxExpense.Fields.CURRENCYCODE)
        If .TaxExpenseID Is Nothing AndAlso .CurrencyID IsNot Nothing Then .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Currency.Get(.CurrencyID).GetSingleValue(Of String)(Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

        ' The expense-type list depends on the category. With a category, the list is loaded for
        ' that category and the combo gets full dependency access; without one, the combo gets no
        ' access. A failed list load throws.
        If .ExpenseCategoryID IsNot Nothing Then
          .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
          SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType.Get(Nothing, .ExpenseCategoryID)
          If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM)
          .ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, ExpenseType.Fields.EXPENSETYPEID, ExpenseType.Fields.EXPENSETYPENAME)
        Else
          .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
        End If

        If .TaxExpenseID IsNot Nothing Then .ExpenseTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxExpense.Fields.EXPENSETYPEID)
        If .TaxExpenseID IsNot Nothing Then .IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxExpense.Fields.ISOTHER)
        ' For a new record, IsOther comes from the selected expense type's own row, and only when
        ' a type is selected.
        If .TaxExpenseID Is Nothing AndAlso .ExpenseTypeIDComboBox.SelectedValue IsNot Nothing Then .IsOther = RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(ExpenseType.Fields.ISOTHER)

        If .IsOther = True Then
          .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"
        Else
          .OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "
        End If

        WFSV.IsSuppressEvents = False
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' Collects every rule failure, shows them together in one message joined by line breaks, and
    ''' returns True only when none were found. An empty amount passes; for example, with MinValue
    ''' 0, an amount of -5 fails.
    ''' </summary>
    Friend Function Main_PreSave() As Boolean
      With _cfg.Fields

        Dim ErrorMessages As New List(Of String)

        If .ExpenseAmtTextBox.Value IsNot Nothing AndAlso .ExpenseAmtTextBox.Value < .ExpenseAmtTextBox.MinValue Then ErrorMessages.Add($"* Expense Amt is less than the minimum value ({.ExpenseAmtTextBox.MinValue})")
        If ErrorMessages.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, ErrorMessages))
        End If
        Return ErrorMessages.Count = 0
      End With
    End Function

    ''' <summary>
    ''' For a new record TaxExpenseID is Nothing; on success the returned value becomes
    ''' TaxExpenseID, so later saves and refreshes target the same row. On failure IsDirty is left
    ''' as it was, the error is logged unless it is a validation result, and the user sees the
    ''' message.
    ''' </summary>
    Friend Function Main_Save() As Boolean
      With _cfg.Fields

        Dim Result As ProcResult = RENNONOR.DataLayer.TaxExpense.Save(
          .TaxExpenseID,
          .TaxReturnID,
          .ExpenseCategoryID,
          .ExpenseTypeIDComboBox.SelectedValue,
          .OtherExpenseTextTextBox.Value,
          .CurrencyID,
          .ExpenseAmtTextBox.Value
        )

        If Result.Success Then
          .TaxExpenseID = Result.ReturnValue
          IsDirty = False
        Else
          If Result.IsNotValidation Then MainForm.LogScreenProcResultError(Result)
          MessageBoxHelper.ShowOK(Result.UserErrorMessage())
        End If
        ' Copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = Result.HasRowVersionValidation

        Return Result.Success

      End With
    End Function

    ''' <summary>
    ''' Returns False after showing the error; IsDirty and TaxExpenseID are left unchanged in both
    ''' outcomes.
    ''' </summary>
    Public Function Delete() As Boolean
      Dim Result As ProcResult = RENNONOR.DataLayer.TaxExpense.Delete(_cfg.Fields.TaxExpenseID)
      If Result.Success Then
        Return True
      Else
        If Result.IsNotValidation Then MainForm.LogScreenProcResultError(Result)
        MessageBoxHelper.ShowOK(Result.UserErrorMessage())
        Return False
      End If
    End Function

  End Class

End Namespace
