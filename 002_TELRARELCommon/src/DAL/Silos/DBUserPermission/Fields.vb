Namespace DAL.Silos.DBUserPermission
''' <summary>
''' Column names read from usp_Permissions_GetDBUserPermission rows.
''' </summary>
Public Module Fields
    Public DBUSERPERMISSIONID As String = "DBUSERPERMISSIONID"
    Public DBUSERPERMISSIONNAME As String = "DBUSERPERMISSIONNAME"
End Module
End Namespace
