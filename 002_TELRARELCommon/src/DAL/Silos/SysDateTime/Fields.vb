Namespace DAL.Silos.SysDateTime
''' <summary>
''' Column names read from usp_System_GetSysDateTime rows.
''' </summary>
Public Module Fields
    Public SYSDATETIME As String = "SYSDATETIME"
End Module
End Namespace
