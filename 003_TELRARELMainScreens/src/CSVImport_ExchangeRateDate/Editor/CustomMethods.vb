' Imports a user-chosen CSV of daily exchange rates into a staging table and reports how many rows
' passed server-side validation. Import is the only entry point and runs every stage in order on
' the UI thread: it picks the file, deletes earlier staged rows, parses the CSV, stamps the
' selected source onto each row, bulk copies into ExchangeRateDateImport, validates, then counts
' valid and invalid rows from cached queries. Each early exit on a failure or cancel shown here
' clears the import flag and calls BusinessLogic.RefreshState, so the source combo unlocks.
' UpdateProgress writes status text and pumps window messages so it repaints while the import
' works.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.FileImportHelper.Base
Imports TELRAREL.Common.Helpers.FileImportHelper.Model
Imports TELRAREL.Common.Helpers.FileImportHelper
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace CSVImport_ExchangeRateDate.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Fields "

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Column names shared by the import model and the later SetField call; a name that differs
    ''' between them would no longer match.
    ''' </summary>
    Private Const CURRENCYSERIESNAME As String = "CurrencySeriesName"
    Private Const EXCHANGERATEDATE As String = "ExchangeRateDate"
    Private Const EXCHANGERATETOUSD As String = "ExchangeRateToUSD"
    Private Const EXCHANGERATESOURCEID As String = "ExchangeRateSourceID"

#End Region

#Region " Constructors "

    Friend Sub New(config As Configuration)

        _cfg = config

    End Sub

#End Region

#Region " Methods "

    Friend Function Import() As TELRAREL.Common.Structures.ICustomMethodResult

        With _cfg.Fields

            UpdateProgress("")
            Dim filePath As String = MainFormHelpers.ShowOpenFileDialog("Please select a Daily Exchange Rates file to import", filter:="CSV Document (*.csv)|*.csv")

            ' The flag is set before the cancel check, so even a cancelled dialog passes through
            ' one lock and unlock of the source combo.
            .IsImportInProgress = True
            _cfg.BusinessLogic.RefreshState()

            'handle cancel
            If String.IsNullOrEmpty(filePath) Then
                .IsImportInProgress = False
                _cfg.BusinessLogic.RefreshState()
                Return New Structures.CustomMethodCancel
            End If

            'prepare the import model to manage row loading into the table
            Dim importModel As New TELRAREL.Common.Helpers.FileImportHelper.Model.ImportFileModel(filePath)
            ' RowNo, IsValid and ErrorMessage are added with no caption or size, unlike the three
            ' data columns that carry captions.
            importModel.AddColumn("RowNo", Nothing, GetType(Integer), Nothing)
            importModel.AddColumn(CURRENCYSERIESNAME, "Currency Series Name", GetType(String), 25)
            importModel.AddColumn(EXCHANGERATEDATE, "Exchange Rate Date", GetType(Date), 50)
            importModel.AddColumn(EXCHANGERATETOUSD, "Exchange Rate to USD", GetType(Decimal), 25)
            importModel.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing)
            importModel.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing)

            'Clear out any existing import rows for this user
            Dim result As ProcResult = RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute()
            If Not result.Success Then
                .IsImportInProgress = False
                _cfg.BusinessLogic.RefreshState()
                Return New Structures.CustomMethodError(result)
            End If

            'do the import - validate the file is able to be imported/mapped to a table
            Dim importHelper As New CSVImportHelper(importModel)
            ' SaveRow keeps every parsed row and only reports progress; the rows stay in
            ' importHelper.ImportData for the steps below.
            Dim importResult As Model.FileImportResult = importHelper.Import(AddressOf SaveRow)
            If Not importResult.IsSuccess Then
                .IsImportInProgress = False
                _cfg.BusinessLogic.RefreshState()
                Return New Structures.CustomMethodError(importResult.ErrorMessage)
            End If


            UpdateProgress("Processing row(s)...")
            'Add in the additional column
            importHelper.ImportData.Columns.Add(EXCHANGERATESOURCEID, GetType(Integer))

            For Each r As DataRow In importHelper.ImportData.Rows()
                ' Every row gets the same source, the value selected in the combo, which
                ' RefreshState keeps read-only during the import.
                r.SetField(Of Integer?)(EXCHANGERATESOURCEID, .ExchangeRateSourceIDComboBox.SelectedValue)
            Next

            'fire in the SQL bulk copy
            importResult = importHelper.SQLBulkCopy(tableName:="ExchangeRateDateImport")
            If Not importResult.IsSuccess Then
                Dim message As String
                ' Known server error texts are matched by substring and replaced with friendlier
                ' wording; any other error is shown as returned.
                If importResult.ErrorMessage.Contains("permission was denied on the object") Then
                    message = "This user does not have permission to execute the bulk insert process"
                ElseIf importResult.ErrorMessage.Contains("Execution Timeout Expired") Then
                    message = "The bulk insert process has timed out. Please try again."
                Else
                    message = importResult.ErrorMessage
                End If

                UpdateProgress("Row processing failed")

                'clean up
                .IsImportInProgress = False
                _cfg.BusinessLogic.RefreshState()

                Return New Structures.CustomMethodError($"An error occurred while processing row(s):{vbCrLf}{vbCrLf}{message}")
            End If

            'begin validation of the rows
            UpdateProgress("Validating import...")
            Dim validateResult As ProcResult = RENNONOR.DataLayer.ExchangeRateDateImport_Validate.Execute()
            If Not validateResult.Success Then
                UpdateProgress("Import validation failed")
                .IsImportInProgress = False
                _cfg.BusinessLogic.RefreshState()

                ' A failed validation also deletes the staged rows. If that delete fails, its
                ' error is returned in place of the validation error.
                result = RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute()
                If Not result.Success Then
                    Return New Structures.CustomMethodError(result)
                End If

                Return New Structures.CustomMethodError($"An error occurred while validating the import:{vbCrLf}{vbCrLf}{validateResult.ErrorMessage}")
            End If

            'the validation has completed we can query the cache data to find out the import status
            'and clean up and prompt appropriately
            Dim validResult As CacheItem = RENNONOR.DataLayer.ExchangeRateDate_ValidImport.Get
            If Not validResult.Success Then
                Return New Structures.CustomMethodError(validResult)
            End If

            Dim invalidResult As CacheItem = RENNONOR.DataLayer.ExchangeRateDate_InvalidImport.Get
            If Not invalidResult.Success Then
                Return New Structures.CustomMethodError(invalidResult)
            End If

            Dim validRows As Integer = validResult.Data.Rows.Count
            Dim invalidRows As Integer = invalidResult.Data.Rows.Count

            ' No rows at all counts as an empty file and fails. With invalid rows, for example 10
            ' valid and 2 invalid, the user sees both counts, but the method still returns
            ' success. With only valid rows it succeeds silently.
            If validRows = 0 OrElse invalidRows > 0 Then
                If invalidRows = 0 Then
                    .IsImportInProgress = False
                    _cfg.BusinessLogic.RefreshState()

                    Return New Structures.CustomMethodError("This file is empty")
                End If

                Dim message As String = $"Error(s) occurred while importing this file:{vbCrLf}{vbCrLf}{validRows} valid row(s){vbCrLf}"
                message &= $"{invalidRows} invalid row(s){vbCrLf}{vbCrLf}" &
                                  "All invalid rows must be resolved or discarded before Daily Exchange Rates can be added."

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(message, True)
            End If

            Return New Structures.CustomMethodSuccess

        End With

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Row callback for CSVImportHelper: it shows the running record number and accepts each row
    ''' with no error text.
    ''' </summary>
    Private Function SaveRow(recordNo As Integer, importRow As DataRow) As Model.SaveRowResult
        UpdateProgress($"Rows imported: {recordNo}")
        Return New Model.SaveRowResult(Nothing, True)
    End Function

    Private Sub UpdateProgress(message As String)
        _cfg.Fields.ImportProgressTextBox.Value = message
        ' DoEvents lets the text box repaint during the long synchronous import, at the cost of
        ' handling other queued window messages too.
        Application.DoEvents()
    End Sub

#End Region

End Class
End Namespace
