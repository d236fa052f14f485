Namespace DAL.Silos.SQLUser_Invalid
''' <summary>
''' Column names read from usp_Permissions_GetSQLUser_Invalid rows.
''' </summary>
Public Module Fields
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
