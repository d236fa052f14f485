' Reads a comma-separated text file into a DataTable shaped by ImportFileModel, checks and
' converts each cell, and marks every row with RowNo, IsValid and ErrorMessage. When the model
' asks for generation, the constructor builds the column list itself as plain strings, naming
' columns from the header line or with placeholders. Import then checks the header or the column
' count and walks the lines from StartRowNo. Cell problems are collected into the row rather than
' stopping the import. Each non-empty row goes to the optional saveRow callback, and a failure
' there ends the import. Cells are found by splitting each line on every comma.
Imports System.Globalization
Imports System.IO
Imports TELRAREL.Common.Helpers.FileImportHelper.Base
Imports TELRAREL.Common.Helpers.FileImportHelper.Model

Namespace Helpers.FileImportHelper
    Public Class CSVImportHelper
        Inherits Base.FileImportHelper

        Public Sub New(importFileModel As ImportFileModel)
            MyBase.New(importFileModel)

            If _importFileModel.IsGenerateModel Then
                Dim fileRows() As String
                fileRows = File.ReadAllLines(New FileInfo(_importFileModel.FileName).FullName)
                ' HeaderRowNo and StartRowNo are 1-based, and Max clamps to the first line. For
                ' example, HeaderRowNo 2 reads fileRows(1), and with no header row a StartRowNo of
                ' 1 reads fileRows(0), used only to count cells.
                Dim headerRowNo = Math.Max(If(_importFileModel.HeaderRowNo, _importFileModel.StartRowNo) - 1, 0)
                Dim row = fileRows(headerRowNo).Split(CChar(","))

                For cell = 0 To row.Count - 1
                    ' With a header row, a non-blank header is conformed into the field name and
                    ' kept as the caption. A blank header gets a positional name. With no header
                    ' row at all, the third cell becomes Column2 and has no caption.
                    Dim header = row(cell)
                    'This could add duplicate column names, but for now lets keep it
                    _importFileModel.AddColumn(
                        conformSQLFieldName(If(_importFileModel.HeaderRowNo Is Nothing OrElse String.IsNullOrWhiteSpace(header), $"Column{cell}", header)), If(_importFileModel.HeaderRowNo Is Nothing, Nothing, header), GetType(String), Nothing, False)
                Next
                ' These three bookkeeping columns go last. Import skips them by name when matching
                ' file cells and writes them on every row, so a model built elsewhere must contain
                ' them too.
                _importFileModel.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
                _importFileModel.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
                _importFileModel.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)
            End If
        End Sub

        Public Overrides Function Import(Optional saveRow As SaveRowDelegate = Nothing) As FileImportResult
            Dim fileInfo As New FileInfo(_importFileModel.FileName)

            ' The table is rebuilt on every call, so a repeated Import replaces earlier data.
            _importData = New DataTable
            ' Declared outside the try so the catch can include the current row's messages.
            Dim cellInErrorText = ""

            Try
                For Each c In _importFileModel.ColumnList
                    _importData.Columns.Add(c.FieldName, c.Type)
                Next

                Dim fileRows() As String
                fileRows = File.ReadAllLines(fileInfo.FullName)

                If fileRows.Count = 0 Then
                    Return New FileImportResult(False, $"This file is empty")
                End If

                ' Generated models skip the format checks because their columns came from this
                ' same file.
                If Not _importFileModel.IsGenerateModel Then
                    If _importFileModel.HeaderRowNo IsNot Nothing Then
                        ' Header cells are compared in order with the captions of the
                        ' non-bookkeeping columns. A column with no caption still uses up a cell
                        ' but is not checked. A header with too few cells throws and ends in the
                        ' catch's error result.
                        Dim headerRow = fileRows(_importFileModel.HeaderRowNo.Value - 1).Split(CChar(","))
                        Dim colNo = 0
                        For cellNo = 0 To _importFileModel.ColumnList.Count - 1
                            Dim ic = _importFileModel.ColumnList(cellNo)
                            If ic.FieldName <> "RowNo" AndAlso
                               ic.FieldName <> "ErrorMessage" AndAlso
                               ic.FieldName <> "IsValid" Then

                                If String.IsNullOrEmpty(ic.Caption) = False Then
                                    If headerRow(colNo) Is Nothing OrElse
                                        headerRow(colNo).Replace(vbLf, vbCrLf) <> ic.Caption Then

                                        ' The column number reported is 1-based and counts only
                                        ' file columns.
                                        Return New FileImportResult(False, $"This file ({_importFileModel.FileName}) is in an invalid format.{vbCrLf}{vbCrLf}Column '{colNo + 1}' should be '{ic.Caption.Replace(vbCrLf, "")}'")
                                    End If
                                End If
                                colNo += 1
                            End If
                            ic = Nothing
                        Next
                    Else
                        ' Without a header row, only the cell count of the first line of the file
                        ' is checked, and the minus three leaves out the bookkeeping columns. For
                        ' example, 5 data columns plus the three give a Count of 8, so that line
                        ' must split into 5 cells.
                        Dim columnCount = _importFileModel.ColumnList.Count - 3
                        Dim columnsInImportFile = fileRows(0).Split(CChar(",")).Count
                        If columnCount <> columnsInImportFile Then
                            Return New FileImportResult(False, $"This file does not have the expected ({columnCount}) number of column on the first row ({columnsInImportFile})")
                        End If
                    End If
                End If

                ' recordNo is the zero-based index of the first data line and rowNo is its 1-based
                ' line number. For StartRowNo 3, the loop starts at fileRows(2) with rowNo 3.
                Dim recordNo As Integer = _importFileModel.StartRowNo - 1
                Dim rowNo = recordNo + 1

                For row = recordNo To fileRows.Count - 1
                    Dim values() As String = fileRows(row).Split(CChar(","))
                    ' A line with no value in any cell (blank, or only commas) is skipped.
                    Dim rowIsEmpty As Boolean = values.All(Function(v) String.IsNullOrWhiteSpace(v))
                    cellInErrorText = ""
                    Dim rowInError As Boolean = False
                    ' Cells that are empty or fail validation stay unset in the row. An invalid
                    ' row is still kept, marked IsValid False.
                    Dim importRow As DataRow = _importData.NewRow
                    importRow("RowNo") = rowNo
                    Dim colNo = 0

                    For cellNo = 0 To _importFileModel.ColumnList.Count - 1
                        Dim importValue As String = Nothing
                        Dim ic As ImportColumnModel = _importFileModel.ColumnList(cellNo)
                        If ic.FieldName <> "RowNo" AndAlso
                           ic.FieldName <> "ErrorMessage" AndAlso
                           ic.FieldName <> "IsValid" Then

                            ' A whitespace-only cell counts as empty. A non-empty line with fewer cells
                            ' than expected throws here and ends the whole import.
                            If Not rowIsEmpty AndAlso Not String.IsNullOrWhiteSpace(values(colNo)) Then
                                importValue = values(colNo)
                            End If

                            ' An empty required column adds a message and processing moves on.
                            ' Several problems in one row are joined with CRLF, each starting with
                            ' "* ".
                            If String.IsNullOrEmpty(importValue) AndAlso ic.IsRequired Then
                                If cellInErrorText <> "" Then
                                    cellInErrorText = cellInErrorText & vbCrLf
                                End If
                                cellInErrorText = cellInErrorText & $"* {ic.CompositeCaption} must have a value"
                                rowInError = True
                            ElseIf Not String.IsNullOrEmpty(importValue) Then
                                ' Columns of any type other than these four get no value, even
                                ' when the cell has text.
                                Select Case ic.Type
                                    Case GetType(Decimal)
                                        ' A value that fails the check becomes a row message and
                                        ' its cell stays unset.
                                        If IsNumeric(importValue, NumberStyles.AllowDecimalPoint) Then
                                            importRow(ic.FieldName) = CDec(importValue)
                                        Else
                                            If String.IsNullOrEmpty(importValue) = False Then
                                                If cellInErrorText <> "" Then
                                                    cellInErrorText = cellInErrorText & vbCrLf
                                                End If
                                                cellInErrorText = cellInErrorText & $"* {ic.CompositeCaption} '{importValue}' is not a recognised decimal format"
                                                rowInError = True
                                            End If
                                        End If
                                    Case GetType(Integer)
                                        ' The Mod 1 test accepts only whole values. For example, a
                                        ' value of 12.5 leaves a remainder of 0.5 and is reported.
                                        If IsNumeric(importValue, NumberStyles.Integer) AndAlso CDec(importValue) Mod 1 = 0 Then
                                            importRow(ic.FieldName) = CInt(importValue)
                                        Else
                                            If String.IsNullOrEmpty(importValue) = False Then
                                                If cellInErrorText <> "" Then
                                                    cellInErrorText = cellInErrorText & vbCrLf
                                                End If
                                                cellInErrorText = cellInErrorText & $"* {ic.CompositeCaption} '{importValue}' is not a recognised integer format"
                                                rowInError = True
                                            End If
                                        End If
                                    Case GetType(Date)
                                        ' IsDate and CDate follow the current culture's date
                                        ' formats, so the same text can pass or fail depending on
                                        ' the machine's settings.
                                        If IsDate(importValue) Then
                                            importRow(ic.FieldName) = CDate(importValue)
                                        Else
                                            If String.IsNullOrEmpty(importValue) = False Then
                                                If cellInErrorText <> "" Then
                                                    cellInErrorText = cellInErrorText & vbCrLf
                                                End If
                                                cellInErrorText = cellInErrorText & $"* {ic.CompositeCaption} '{importValue}' is not a recognised date format"
                                                rowInError = True
                                            End If
                                        End If
                                    Case GetType(String)
                                        ' A Length of Nothing means no limit. Otherwise characters
                                        ' are counted, so with Length 10 an 11-character value is
                                        ' an error.
                                        If ic.Length Is Nothing OrElse
                                            importValue.Length <= ic.Length Then
                                            importRow(ic.FieldName) = importValue
                                        Else
                                            If cellInErrorText <> "" Then
                                                cellInErrorText = cellInErrorText & vbCrLf
                                            End If
                                            cellInErrorText = cellInErrorText & $"* {ic.CompositeCaption} '{importValue}' exceeds the maximum length of {ic.Length} characters"
                                            rowInError = True
                                        End If
                                End Select
                            End If
                            ' colNo advances only for file columns, so the bookkeeping columns do
                            ' not shift cell positions wherever they sit in the list.
                            colNo += 1
                        End If
                        ic = Nothing
                    Next
                    importRow("ErrorMessage") = If(rowInError, cellInErrorText, Nothing)
                    importRow("IsValid") = Not rowInError

                    ' Skipped lines still advance rowNo, so RowNo keeps matching the line number
                    ' in the file.
                    If Not rowIsEmpty Then
                        _importData.Rows.Add(importRow)

                        If saveRow Is Nothing = False Then
                            ' The callback gets a 1-based record number relative to StartRowNo
                            ' that also counts skipped blank lines, so with StartRowNo 3 the line
                            ' at rowNo 5 is passed as 3. Invalid rows are passed too, with IsValid
                            ' False.
                            Dim saveRowResult As SaveRowResult = saveRow(1 + rowNo - _importFileModel.StartRowNo, importRow)
                            If Not saveRowResult.IsSuccess Then
                                ' Rows already added stay in ImportData, and the message names the
                                ' line in the file.
                                Return New FileImportResult(saveRowResult.IsSuccess, $"An error occurred while importing Row {rowNo}: {saveRowResult.ErrorMessage}")
                            End If
                        End If
                    End If

                    rowNo += 1
                Next
            Catch ex As Exception
                ' Any exception, such as a short line indexed past its cells or a missing
                ' bookkeeping column, ends the import. The message gives the file name, any
                ' messages gathered for the current row, and the exception text.
                Return New FileImportResult(False, $"An error occurred while importing {_importFileModel.FileName}: {If(Not String.IsNullOrEmpty(cellInErrorText), $"Cell {cellInErrorText}", "")}{vbCrLf}{ex.Message}")
            End Try

            Return New FileImportResult(True, Nothing)
        End Function
    End Class
End Namespace
