Namespace DAL.Silos.DBUser_IsVerifyEmailPending
''' <summary>
''' Column names read from usp_Permissions_GetDBUser_IsVerifyEmailPending rows.
''' </summary>
Public Module Fields
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public DBUSERID As String = "DBUSERID"
    Public EMAILADDRESS As String = "EMAILADDRESS"
End Module
End Namespace
