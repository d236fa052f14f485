Namespace DAL.Silos.DBUser_DALSecurity
''' <summary>
''' Column names read from usp_Permissions_GetDBUser_DALSecurity rows.
''' </summary>
Public Module Fields
    Public DBUSERID As String = "DBUSERID"
    ''' <summary>
    ''' Other silos read this column from the first row of a DBUser_DALSecurity result to get the
    ''' user name they pass to Finalise.
    ''' </summary>
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public HASCHANGELOG As String = "HASCHANGELOG"
    Public USERROLEID As String = "USERROLEID"
    Public USERROLENAME As String = "USERROLENAME"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public ISACTIVE As String = "ISACTIVE"
End Module
End Namespace
