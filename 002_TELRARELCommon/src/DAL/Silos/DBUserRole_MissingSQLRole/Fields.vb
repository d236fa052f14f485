Namespace DAL.Silos.DBUserRole_MissingSQLRole
''' <summary>
''' Column names read from usp_Permissions_GetDBUserRole_MissingSQLRole rows.
''' </summary>
Public Module Fields
    Public SQLROLENAME As String = "SQLROLENAME"
End Module
End Namespace
