Namespace DAL.Silos.DBSecurityGroup
''' <summary>
''' Column names read from usp_Permissions_GetDBSecurityGroup rows.
''' </summary>
Public Module Fields
    Public DBSECURITYGROUPID As String = "DBSECURITYGROUPID"
    Public DBSECURITYGROUPNAME As String = "DBSECURITYGROUPNAME"
End Module
End Namespace
