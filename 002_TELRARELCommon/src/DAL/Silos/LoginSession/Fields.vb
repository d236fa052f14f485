Namespace DAL.Silos.LoginSession
''' <summary>
''' Column names read from usp_Permissions_GetLoginSession rows.
''' </summary>
Public Module Fields
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public PROCESSID As String = "PROCESSID"
    Public SESSIONID As String = "SESSIONID"
End Module
End Namespace
