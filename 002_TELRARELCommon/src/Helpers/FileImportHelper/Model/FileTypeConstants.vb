' Filter strings pairing a label and a wildcard pattern with a pipe, as file dialogs expect.
Namespace Helpers.FileImportHelper.Model
Public Module FileTypeConstants
  Public Const EXTENSION_LIST_EXCEL As String = "Excel Workbook (*.xlsx)|*.xlsx"
  Public Const EXTENSION_LIST_CSV As String = "CSV Document (*.csv)|*.csv"

End Module
End Namespace
