Imports System.Globalization
Imports System.IO
Imports ClosedXML.Excel
Imports TELRAREL.Common.Helpers.FileImportHelper.Base
Imports TELRAREL.Common.Helpers.FileImportHelper.Model

Namespace Helpers.FileImportHelper
    ''' <summary>
    ''' Reads one worksheet of an .xlsx workbook into ImportData, with the same column checks and
    ''' row validation as the CSV import: the header row must carry the captions, each record gets
    ''' RowNo, IsValid and one "* " line per failing cell in ErrorMessage. Rows with no value at all
    ''' are skipped.
    ''' </summary>
    Public Class ExcelImportHelper
        Inherits Base.FileImportHelper

        Public Sub New(importFileModel As ImportFileModel)
            MyBase.New(importFileModel)
        End Sub

        Public Overrides Function Import(Optional saveRow As SaveRowDelegate = Nothing) As FileImportResult
            ' A fresh table per call, typed from ColumnList, so a second Import does not add to
            ' the rows of the first.
            _importData = New DataTable
            Dim cellInErrorText = ""

            Try
                For Each c In _importFileModel.ColumnList
                    _importData.Columns.Add(c.FieldName, c.Type)
                Next
                ' The bookkeeping columns are filled by the import itself; the rest map to
                ' worksheet columns by position, the first to column A, the second to B.
                Dim fileColumns = _importFileModel.ColumnList.Where(Function(c) c.FieldName <> ImportColumnConstants.ROW_NO AndAlso c.FieldName <> ImportColumnConstants.ROW_ERROR_MESSAGE AndAlso c.FieldName <> ImportColumnConstants.ROW_ISVALID).ToList

                Using workbook As New XLWorkbook(New FileInfo(_importFileModel.FileName).FullName)
                    ' With no sheet name the first worksheet is read; Worksheet(index) counts from
                    ' 1.
                    Dim sheet As IXLWorksheet = If(_importFileModel.SheetName Is Nothing, workbook.Worksheet(1), workbook.Worksheet(_importFileModel.SheetName))
                    ' LastRowUsed is Nothing for a sheet with no used cell; that is read as 0 and
                    ' reported as an empty file.
                    Dim lastRowNo As Integer = If(sheet.LastRowUsed()?.RowNumber(), 0)
                    If lastRowNo = 0 Then
                        Return New FileImportResult(False, $"This file is empty")
                    End If

                    ' The captions must stand in the header row, one per file column, in order.
                    If _importFileModel.HeaderRowNo.HasValue Then
                        For colNo = 0 To fileColumns.Count - 1
                            Dim ic = fileColumns(colNo)
                            ' Columns with no caption are not checked; LF line breaks in the cell
                            ' text are turned into CRLF before the comparison with the caption.
                            If Not String.IsNullOrEmpty(ic.Caption) AndAlso CellText(sheet.Cell(_importFileModel.HeaderRowNo.Value, colNo + 1)).Replace(vbLf, vbCrLf) <> ic.Caption Then
                                Return New FileImportResult(False, $"This file ({_importFileModel.FileName}) is in an invalid format.{vbCrLf}{vbCrLf}Column '{colNo + 1}' should be '{ic.Caption.Replace(vbCrLf, "")}'")
                            End If
                        Next
                    End If

                    ' Runs up to and including the last used row; rows above StartRowNo, the
                    ' header among them, are never read as data.
                    For rowNo = _importFileModel.StartRowNo To lastRowNo
                        cellInErrorText = ""
                        Dim rowInError As Boolean = False
                        Dim rowIsEmpty As Boolean = True
                        Dim importRow As DataRow = _importData.NewRow
                        importRow(ImportColumnConstants.ROW_NO) = rowNo

                        For colNo = 0 To fileColumns.Count - 1
                            Dim ic = fileColumns(colNo)
                            Dim importValue As String = CellText(sheet.Cell(rowNo, colNo + 1))
                            ' A whitespace-only cell counts as missing: it does not make the row
                            ' non-empty, and it fails a required column.
                            If String.IsNullOrWhiteSpace(importValue) Then
                                importValue = Nothing
                            Else
                                rowIsEmpty = False
                            End If

                            Dim cellError As String = Nothing
                            If importValue Is Nothing Then
                                If ic.IsRequired Then cellError = $"* {ic.CompositeCaption} must have a value"
                            ElseIf ic.Type Is GetType(Decimal) Then
                                ' The check and CDec both use the current culture, so a value that
                                ' passes also converts; NumberStyles.Number allows group
                                ' separators, so "1,234.5" passes where the comma is the group
                                ' separator.
                                If IsNumeric(importValue, NumberStyles.Number) Then importRow(ic.FieldName) = CDec(importValue) Else cellError = $"* {ic.CompositeCaption} '{importValue}' is not a recognised decimal format"
                            ElseIf ic.Type Is GetType(Integer) Then
                                If IsNumeric(importValue, NumberStyles.Integer) Then importRow(ic.FieldName) = CInt(importValue) Else cellError = $"* {ic.CompositeCaption} '{importValue}' is not a recognised integer format"
                            ElseIf ic.Type Is GetType(Date) Then
                                If IsDate(importValue) Then importRow(ic.FieldName) = CDate(importValue) Else cellError = $"* {ic.CompositeCaption} '{importValue}' is not a recognised date format"
                            ElseIf ic.Length Is Nothing OrElse importValue.Length <= ic.Length Then
                                importRow(ic.FieldName) = importValue
                            Else
                                cellError = $"* {ic.CompositeCaption} '{importValue}' exceeds the maximum length of {ic.Length} characters"
                            End If

                            If cellError IsNot Nothing Then
                                cellInErrorText &= If(cellInErrorText = "", "", vbCrLf) & cellError
                                rowInError = True
                            End If
                        Next
                        ' Every failing cell of the row is listed, one per line, and IsValid is
                        ' False when any cell fails.
                        importRow(ImportColumnConstants.ROW_ERROR_MESSAGE) = If(rowInError, cellInErrorText, Nothing)
                        importRow(ImportColumnConstants.ROW_ISVALID) = Not rowInError

                        ' An empty row is neither kept nor passed to saveRow, but it still counts
                        ' toward the number saveRow receives: with StartRowNo 2, worksheet row 5
                        ' is passed as 4 even if row 3 was empty.
                        If Not rowIsEmpty Then
                            _importData.Rows.Add(importRow)
                            If saveRow IsNot Nothing Then
                                Dim saveRowResult As SaveRowResult = saveRow(1 + rowNo - _importFileModel.StartRowNo, importRow)
                                ' The first failure from saveRow ends the import at that row, and
                                ' the message reports the worksheet row number.
                                If Not saveRowResult.IsSuccess Then
                                    Return New FileImportResult(False, $"An error occurred while importing Row {rowNo}: {saveRowResult.ErrorMessage}")
                                End If
                            End If
                        End If
                    Next
                End Using
            Catch ex As Exception
                ' cellInErrorText is reset for each row, so only the errors of the row being read
                ' when the exception occurred are shown.
                Return New FileImportResult(False, $"An error occurred while importing {_importFileModel.FileName}: {If(Not String.IsNullOrEmpty(cellInErrorText), $"Cell {cellInErrorText}", "")}{vbCrLf}{ex.Message}")
            End Try

            Return New FileImportResult(True, Nothing)
        End Function

        ''' <summary>
        ''' A cell as text: numbers and dates in the current culture (as the CSV import reads
        ''' them), anything else as written.
        ''' </summary>
        Private Shared Function CellText(cell As IXLCell) As String
            ' A missing or blank cell gives "", which Import treats as no value.
            If cell Is Nothing OrElse cell.IsEmpty() Then Return ""
            Select Case cell.DataType
                Case XLDataType.Number
                    ' Numbers are turned back into text so Import parses every column from a
                    ' string; for example, 1234.5 becomes "1234,5" in a culture with a comma
                    ' decimal, and the culture-aware parse then reads it back correctly.
                    Return cell.GetDouble().ToString(CultureInfo.CurrentCulture)
                Case XLDataType.DateTime
                    Return cell.GetDateTime().ToString(CultureInfo.CurrentCulture)
                Case Else
                    ' Text, booleans and other types come back as Excel displays them, with cell
                    ' formatting applied.
                    Return cell.GetFormattedString()
            End Select
        End Function
    End Class
End Namespace
