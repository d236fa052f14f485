Namespace DAL.Silos.DBUser_IsAllPasswordResetEmailPending
''' <summary>
''' Column names read from usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' COMPOSITEUSERNAME and DBUSERID match names in DBUser_DALSecurity.Fields, but this module is
    ''' separate. Rows from this procedure are read through these fields.
    ''' </summary>
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public EMAILREMOTESERVERID As String = "EMAILREMOTESERVERID"
    Public ISWEBPASSWORDRESETREQUEST As String = "ISWEBPASSWORDRESETREQUEST"
    Public ISWEBUSER As String = "ISWEBUSER"
    Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"
    Public VALIDATIONCODE As String = "VALIDATIONCODE"
End Module
End Namespace
