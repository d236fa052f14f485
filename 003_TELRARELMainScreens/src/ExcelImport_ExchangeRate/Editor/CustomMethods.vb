' Runs the annual exchange-rate import from a chosen .xlsx file, reporting each stage in the
' progress text box. The file is read row by row against a fixed column schema, bulk-copied into
' ExchangeRateImport and validated by data-layer calls. The valid and invalid rows are then
' counted to decide the outcome. A failing step returns a CustomMethodError that
' Main_PreSave_Action shows to the user, and cancelling the file dialog returns
' CustomMethodCancel.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.FileImportHelper
Imports TELRAREL.Common.Helpers.FileImportHelper.Base
Imports TELRAREL.Common.Helpers.FileImportHelper.Enums
Imports TELRAREL.Common.Helpers.FileImportHelper.Model
Imports TELRAREL.Common.Structures



Namespace ExcelImport_ExchangeRate.Editor

Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    'Configuration Connection
    Private ReadOnly _cfg As Configuration

    Const CURRENCYCODE = "CurrencyCode"
    Const CALENDARYEAR = "CalendarYear"

    Const EXCHANGERATE = "ExchangeRate"
    Const TREASURYEXCHANGERATE = "TreasuryExchangeRate"

    Const EXCHANGERATESOURCENAME = "ExchangeRateSourceName"
    Const TREASURYEXCHANGERATESOURCENAME = "TreasuryExchangeRateSourceName"

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function Import() As ICustomMethodResult

        Dim fields = _cfg.Fields
        UpdateProgress(String.Empty)

        Dim filepath = ShowOpenFileDialog("Please select a Annual Exchange Rates file to import", Nothing,
                                          "Excel Workbook (*.xlsx)|*.xlsx", Nothing)
        ' An empty or missing path ends the import before any data-layer call is made.
        If String.IsNullOrEmpty(filepath) Then
            Return New CustomMethodCancel
        End If

        ' Create import object and setup column schema
        Dim importFile As New ImportFileModel(filepath, Nothing, False, 1, 2)
        ' Data columns pair an internal name from the constants above with a label, a type and a
        ' size value; RowNo, IsValid and ErrorMessage are given no label.
        importFile.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
        importFile.AddColumn(CURRENCYCODE, "Currency Code", GetType(String), 10, False)
        importFile.AddColumn(CALENDARYEAR, "Calendar Year", GetType(Integer), Nothing, False)

        importFile.AddColumn(EXCHANGERATE, "Annual Average Exchange Rate", GetType(Decimal), 25, False)
        importFile.AddColumn(EXCHANGERATESOURCENAME, "Annual Average Exchange Rate Source", GetType(String), 50, False)
        importFile.AddColumn(TREASURYEXCHANGERATE, "Year End Exchange Rate", GetType(Decimal), 25, False)
        importFile.AddColumn(TREASURYEXCHANGERATESOURCENAME, "Year End Exchange Rate Source", GetType(String), 50, False)


        importFile.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
        importFile.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

        '2025-02-28: Start of change request # EX-1281

        Dim prr = RENNONOR.DataLayer.ExchangeRateImport_Delete.Execute()

        ' Because ExchangeRateImport_Delete runs before the helper is created, a failure here
        ' stops the import before any row is read.
        If Not prr.Success Then
            Return New CustomMethodError(prr)
        End If

        '2025-02-28: End of change request # EX-1281

        Dim helper As New ExcelImportHelper(importFile)
        ' The helper calls SaveRow once per row with its record number; SaveRow only updates the
        ' progress text and accepts the row.
        Dim result = helper.Import(AddressOf SaveRow)

        If Not result.IsSuccess Then
            Return New CustomMethodError(result.ErrorMessage)
        End If

        '========================================================================================================
        ' 		BULK COPY
        '========================================================================================================
        UpdateProgress("Processing row(s)...")
        result = helper.SQLBulkCopy("ExchangeRateImport", Nothing)

        If Not result.IsSuccess Then
            Dim errorMessage As String

            Select Case True
                ' Select Case True takes the first Case whose test holds, so a message containing
                ' "Execution Timeout Expired" becomes the retry prompt, and any unmatched text is
                ' shown as returned.
                Case result.ErrorMessage.Contains("permission was denied on the object")
                    errorMessage = "This user does not have permission to execute the bulk insert process"
                Case result.ErrorMessage.Contains("Execution Timeout Expired")
                    errorMessage = "The bulk insert process has timed out. Please try again."
                Case Else
                    errorMessage = result.ErrorMessage
            End Select
            UpdateProgress("Row processing failed")
            Return New CustomMethodError($"An error occurred while processing row(s):{vbNewLine}{vbNewLine}{errorMessage}")
        End If

        '========================================================================================================
        ' 		VALIDATION
        '========================================================================================================
        UpdateProgress("Validating import...")

        Dim prr1 = RENNONOR.DataLayer.ExchangeRateImport_Validate.Execute()

        If Not prr1.Success Then
            UpdateProgress("Import validation failed")
            ' After a failed validation ExchangeRateImport_Delete runs again; if that also fails,
            ' its error is returned in place of the validation error.
            prr = RENNONOR.DataLayer.ExchangeRateImport_Delete.Execute()

            If Not prr.Success Then
                Return New CustomMethodError(prr)
            End If
            Return New CustomMethodError($"An error occurred while validating the import:{vbNewLine}{vbNewLine}{prr1.ErrorMessage}")
        End If

        '==========================================================================================================
        '		GET VALID & INVALID ROW(S) & DISPLAY RESULTS
        '==========================================================================================================
        Dim valid = RENNONOR.DataLayer.ExchangeRate_ValidImport.Get()
        If Not valid.Success Then
            Return New CustomMethodError(valid)
        End If

        Dim invalid = RENNONOR.DataLayer.ExchangeRate_InvalidImport.Get()
        If Not invalid.Success Then
            Return New CustomMethodError(invalid)
        End If

        Dim validCount As Integer = valid.Data.Rows.Count
        Dim inValidCount As Integer = invalid.Data.Rows.Count

        ' With 0 valid and 0 invalid rows the file counts as empty and the import fails. Any other
        ' case with invalid rows or no valid rows, such as 8 valid and 2 invalid, shows the counts
        ' in a message box but still returns success. With 5 valid and 0 invalid, success is
        ' returned without a message.
        If validCount = 0 OrElse inValidCount > 0 Then
            If inValidCount = 0 Then
                Return New CustomMethodError("This file is empty")
            End If

            Dim msg As String = $"Error(s) occurred while importing this file:{vbNewLine}{vbNewLine}" &
                                    $"{validCount } valid row(s){vbNewLine}"
            msg += $"{inValidCount } invalid row(s){vbNewLine}{vbNewLine}All invalid rows must be resolved or discarded before Annual Exchange Rates can be added."
            MessageBoxHelper.ShowOK(msg, True)
        End If

        Return New CustomMethodSuccess()
    End Function

    Private Function SaveRow(recordNo As Integer, importRow As DataRow) As SaveRowResult

        ' Called for every row, so the text box counts up as the file is read.
        UpdateProgress($"Rows imported: {recordNo}")
        Return New SaveRowResult(Nothing, True)

    End Function

    Private Sub UpdateProgress(message As String)
        Dim fields = _cfg.Fields

        fields.ImportProgressTextBox.Value = message
        ' DoEvents lets the progress text repaint while the import runs on the UI thread; the save
        ' and cancel buttons were already set to no access before Import was called.
        Application.DoEvents()
    End Sub

End Class
End Namespace
