' Serves as the base for file importers. A subclass's Import fills the protected _importData table
' from a file, following the ImportFileModel column list, and can hand each row to a
' SaveRowDelegate. SQLBulkCopy then writes that same table to a SQL Server table, so Import must
' run before it.
Imports System.Text.RegularExpressions
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.FileImportHelper.Model
Imports Microsoft.Data.SqlClient

Namespace Helpers.FileImportHelper.Base
    Partial Public MustInherit Class FileImportHelper
        Protected ReadOnly _importFileModel As ImportFileModel
        Protected _importData As DataTable

        ''' <summary>
        ''' Called for each imported row. In the CSV importer, a result that is not successful stops
        ''' the import.
        ''' </summary>
        Public Delegate Function SaveRowDelegate(recordNo As Integer, importRow As DataRow) As SaveRowResult

        Public MustOverride Function Import(Optional saveRow As SaveRowDelegate = Nothing) As FileImportResult

        Public ReadOnly Property ImportData As DataTable
            Get
                Return _importData
            End Get
        End Property

        ''' <summary>
        ''' Field names in model order, rebuilt on each read, so the list includes columns added
        ''' after construction.
        ''' </summary>
        Public ReadOnly Property ColumnNameList As List(Of String)
            Get
                Dim result As New List(Of String)
                For Each c In _importFileModel.ColumnList
                    result.Add(c.FieldName)
                Next
                Return result
            End Get
        End Property

        Public Sub New(importFileModel As ImportFileModel)
            _importFileModel = importFileModel
        End Sub

        Public Function SQLBulkCopy(tableName As String, Optional appDBService As AppDBService = Nothing) As FileImportResult
            If appDBService Is Nothing Then
                ' With no service given, the connection string comes from RENNONOR.DataLayer.
                appDBService = RENNONOR.DataLayer
            End If

            Try
                ' UseInternalTransaction runs each batch in its own transaction. With the default
                ' batch size the whole table is one batch, so a failure leaves none of it written.
                Using bulkCopy As New SqlBulkCopy(appDBService.DBConnection.ConnectionString, SqlBulkCopyOptions.UseInternalTransaction)
                    bulkCopy.DestinationTableName = "dbo." & tableName
                    bulkCopy.BulkCopyTimeout = 900

                    ' Columns are mapped by name, so every _importData column, including RowNo,
                    ' IsValid and ErrorMessage when present, must exist in the destination table.
                    For Each c As DataColumn In _importData.Columns
                        bulkCopy.ColumnMappings.Add(c.ColumnName, c.ColumnName)
                    Next

                    bulkCopy.WriteToServer(_importData)
                    bulkCopy.Close()
                End Using
                ' After a successful copy, the calling thread is blocked for ten seconds before
                ' the result is returned.
                System.Threading.Thread.Sleep(10000)
            Catch ex As Exception
                ' The inner exception's message is preferred when there is one.
                Return New FileImportResult(False, If(ex.InnerException?.Message, ex.Message))
            End Try

            Return New FileImportResult(True, Nothing)
        End Function

        ''' <summary>
        ''' Every character that is not an ASCII letter or digit, spaces included, becomes an
        ''' underscore. For example, "Unit Price (£)" gives "Unit_Price____".
        ''' </summary>
        Protected Function ConformSQLFieldName(value As String) As String
            Dim regexItem As New Regex("[^a-zA-Z0-9]")
            Return $"{regexItem.Replace(value, "_").Replace(" ", "")}"
        End Function
    End Class
End Namespace
