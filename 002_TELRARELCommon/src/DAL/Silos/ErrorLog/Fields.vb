Namespace DAL.Silos.ErrorLog
''' <summary>
''' Column names read from usp_System_GetErrorLog rows.
''' </summary>
Public Module Fields
    Public ERRORLOGID As String = "ERRORLOGID"
    Public ERRORLOGNAME As String = "ERRORLOGNAME"
End Module
End Namespace
