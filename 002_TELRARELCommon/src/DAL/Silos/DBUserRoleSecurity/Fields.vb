Namespace DAL.Silos.DBUserRoleSecurity
''' <summary>
''' Column names read from usp_Permissions_GetDBUserRoleSecurity rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' ApplyLinq compares this column with a requested DBUserRoleSecurityID using Equals. It
    ''' removes every row that differs from the caller's copy.
    ''' </summary>
    Public DBUSERROLESECURITYID As String = "DBUSERROLESECURITYID"
    Public USERROLEID As String = "USERROLEID"
    Public USERROLENAME As String = "USERROLENAME"
    Public SECURITYGROUPID As String = "SECURITYGROUPID"
    Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
    Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
    Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
End Module
End Namespace
