' Names for three bookkeeping columns: row number, error message and a validity flag.
Namespace Helpers.FileImportHelper.Model
Public Module ImportColumnConstants
  Public Const ROW_NO As String = "RowNo"
  Public Const ROW_ERROR_MESSAGE As String = "ErrorMessage"
  Public Const ROW_ISVALID As String = "IsValid"

End Module
End Namespace
