Imports System.Runtime.CompilerServices

Namespace Reports.DataSubmission.Template
    ''' <summary>
    ''' GeneralHelpers.Filter in the extension form a template part writes it (table.Filter(column,
    ''' value)).
    ''' </summary>
    Friend Module TemplateExtensions

        <Extension>
        Friend Function Filter(tbl As DataTable, columnName As String, value As Object) As DataTable
            Return Helpers.GeneralHelpers.Filter(tbl, columnName, value)
        End Function

    End Module
End Namespace
