Namespace DAL.Silos.DBUserRoleSecurity_List
''' <summary>
''' Column names read from usp_Permissions_GetDBUserRoleSecurity_List rows.
''' </summary>
Public Module Fields
    Public DBUSERROLESECURITY_LISTID As String = "DBUSERROLESECURITY_LISTID"
    Public DBUSERROLESECURITY_LISTNAME As String = "DBUSERROLESECURITY_LISTNAME"
End Module
End Namespace
