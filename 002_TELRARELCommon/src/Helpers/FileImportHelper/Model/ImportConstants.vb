' A single integer limit of 2 for header-row attempts during file import.
Namespace Helpers.FileImportHelper.Model
Public Module ImportConstants
  Public Const HEADER_ROW_MAX_ATTEMPT As Integer = 2
End Module
End Namespace
