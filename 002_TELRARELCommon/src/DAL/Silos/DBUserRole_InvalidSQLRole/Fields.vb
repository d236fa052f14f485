Namespace DAL.Silos.DBUserRole_InvalidSQLRole
''' <summary>
''' Column names read from usp_Permissions_GetDBUserRole_InvalidSQLRole rows.
''' </summary>
Public Module Fields
    Public SQLROLENAME As String = "SQLROLENAME"
End Module
End Namespace
