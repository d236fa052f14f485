Namespace DAL.Silos.Permissions
''' <summary>
''' Column names read from usp_Permissions_GetPermissions rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value is the column name spelled exactly as its member name. They are Public fields
    ''' rather than constants, so any code can reassign them at run time.
    ''' </summary>
    Public DBUSERID As String = "DBUSERID"
    Public USERROLEID As String = "USERROLEID"
    Public USERROLENAME As String = "USERROLENAME"
    Public SECURITYGROUPID As String = "SECURITYGROUPID"
    Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
    Public MENUSECTIONID As String = "MENUSECTIONID"
    Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
    Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
End Module
End Namespace
