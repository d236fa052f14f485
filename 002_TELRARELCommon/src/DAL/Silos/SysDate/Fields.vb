Namespace DAL.Silos.SysDate
''' <summary>
''' Column names read from usp_System_GetSysDate rows.
''' </summary>
Public Module Fields
    Public SYSDATE As String = "SYSDATE"
End Module
End Namespace
