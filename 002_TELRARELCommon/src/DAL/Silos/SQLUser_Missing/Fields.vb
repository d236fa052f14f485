Namespace DAL.Silos.SQLUser_Missing
''' <summary>
''' Column names read from usp_Permissions_GetSQLUser_Missing rows.
''' </summary>
Public Module Fields
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
