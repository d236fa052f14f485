Namespace DAL.Silos.LocalDateTime
''' <summary>
''' Column names read from usp_System_GetLocalDateTime rows.
''' </summary>
Public Module Fields
    Public LOCALDATETIME As String = "LOCALDATETIME"
End Module
End Namespace
