Namespace DAL.Silos.DBUser_ByUserName
''' <summary>
''' Column names read from usp_Permissions_GetDBUser_ByUserName rows.
''' </summary>
Public Module Fields
    Public DBUSER_BYUSERNAMEID As String = "DBUSER_BYUSERNAMEID"
    Public DBUSER_BYUSERNAMENAME As String = "DBUSER_BYUSERNAMENAME"
End Module
End Namespace
