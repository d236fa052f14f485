Namespace DAL.Silos.DBUserRole
''' <summary>
''' Column names read from usp_Permissions_GetDBUserRole rows.
''' </summary>
Public Module Fields
    Public ISCLIENT As String = "ISCLIENT"
    Public USERROLEID As String = "USERROLEID"
    Public USERROLENAME As String = "USERROLENAME"
    Public USERCOUNT As String = "USERCOUNT"
End Module
End Namespace
