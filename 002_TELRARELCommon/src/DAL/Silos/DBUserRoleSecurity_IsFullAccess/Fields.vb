Namespace DAL.Silos.DBUserRoleSecurity_IsFullAccess
''' <summary>
''' Column names read from usp_Permissions_GetDBUserRoleSecurity_IsFullAccess rows.
''' </summary>
Public Module Fields
    Public USERROLEID As String = "USERROLEID"
    Public SECURITYGROUPID As String = "SECURITYGROUPID"
    Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
End Module
End Namespace
