Namespace DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending
''' <summary>
''' Column names read from usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending rows.
''' </summary>
Public Module Fields
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public DBUSERID As String = "DBUSERID"
    Public EMAILADDRESS As String = "EMAILADDRESS"
End Module
End Namespace
