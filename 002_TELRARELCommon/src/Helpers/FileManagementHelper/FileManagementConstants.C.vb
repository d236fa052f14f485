' Result codes for file operations; OK is zero, so an unset result reads as OK.
Namespace Helpers.FileManagementHelper
Public Module FileManagementConstants
  Public Enum FILE_MANAGEMENT_RESULT
    OK
    CONNECTION_ERROR
    OPERATION_FAILED
    FILE_NOT_FOUND
    FILE_EXISTS
  End Enum
End Module
End Namespace
