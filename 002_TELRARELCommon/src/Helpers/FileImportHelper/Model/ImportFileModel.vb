Namespace Helpers.FileImportHelper.Model
''' <summary>
''' Describes one file to import: where it is, which rows hold the header and the first record
''' (1-based), and the columns to read, in file order, followed by RowNo, IsValid and ErrorMessage.
''' </summary>
Public Class ImportFileModel

    Public ReadOnly Property FileName As String
    ''' <summary>
    ''' The worksheet to read from a workbook; Nothing reads the first one.
    ''' </summary>
    Public ReadOnly Property SheetName As String
    ''' <summary>
    ''' True when the columns are taken from the file's header row instead of AddColumn.
    ''' </summary>
    Public ReadOnly Property IsGenerateModel As Boolean
    Public ReadOnly Property HeaderRowNo As Integer?
    Public ReadOnly Property StartRowNo As Integer
    Public ReadOnly Property ColumnList As New List(Of ImportColumnModel)

    ''' <summary>
    ''' A file with its header in row 1 and its records from row 2.
    ''' </summary>
    Public Sub New(fileName As String)
        Me.New(fileName, Nothing, False, 1, 2)
    End Sub

    Public Sub New(fileName As String, sheetName As String, isGenerateModel As Boolean, headerRowNo As Integer?, startRowNo As Integer)
        Me.FileName = fileName
        Me.SheetName = sheetName
        Me.IsGenerateModel = isGenerateModel
        Me.HeaderRowNo = headerRowNo
        Me.StartRowNo = startRowNo
    End Sub

    ''' <summary>
    ''' fieldName is the column of the import table, caption the header text the file must have
    ''' (Nothing for the RowNo / IsValid / ErrorMessage columns), length the maximum text length.
    ''' </summary>
    Public Sub AddColumn(fieldName As String, caption As String, type As Type, Optional length As Integer? = Nothing, Optional isRequired As Boolean = False)
        ColumnList.Add(New ImportColumnModel(fieldName, caption, type, length, isRequired))
    End Sub

End Class

Public Class ImportColumnModel

    Public ReadOnly Property FieldName As String
    Public ReadOnly Property Caption As String
    Public ReadOnly Property Type As Type
    Public ReadOnly Property Length As Integer?
    Public ReadOnly Property IsRequired As Boolean

    ''' <summary>
    ''' The caption, or the field name where there is none, as used in error messages.
    ''' </summary>
    Public ReadOnly Property CompositeCaption As String
        Get
            Return $"'{If(String.IsNullOrEmpty(Caption), FieldName, Caption.Replace(vbCrLf, " "))}'"
        End Get
    End Property

    Public Sub New(fieldName As String, caption As String, type As Type, Optional length As Integer? = Nothing, Optional isRequired As Boolean = False)
        Me.FieldName = fieldName
        Me.Caption = caption
        Me.Type = type
        Me.Length = length
        Me.IsRequired = isRequired
    End Sub

End Class

Public Class FileImportResult
    Public ReadOnly Property IsSuccess As Boolean
    Public ReadOnly Property ErrorMessage As String
    Public Sub New(isSuccess As Boolean, errorMessage As String)
        Me.IsSuccess = isSuccess
        Me.ErrorMessage = errorMessage
    End Sub
End Class

''' <summary>
''' The answer of a SaveRow callback (note the argument order: message first).
''' </summary>
Public Class SaveRowResult
    Public ReadOnly Property IsSuccess As Boolean
    Public ReadOnly Property ErrorMessage As String
    Public Sub New(errorMessage As String, isSuccess As Boolean)
        Me.ErrorMessage = errorMessage
        Me.IsSuccess = isSuccess
    End Sub
End Class
End Namespace
