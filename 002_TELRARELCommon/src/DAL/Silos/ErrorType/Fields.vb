Namespace DAL.Silos.ErrorType
''' <summary>
''' Column names read from usp_System_GetErrorType rows.
''' </summary>
Public Module Fields
    Public ERRORTYPEID As String = "ERRORTYPEID"
    Public ERRORTYPENAME As String = "ERRORTYPENAME"
End Module
End Namespace
