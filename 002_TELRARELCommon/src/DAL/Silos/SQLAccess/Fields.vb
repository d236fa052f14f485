Namespace DAL.Silos.SQLAccess
''' <summary>
''' Column names read from usp_Permissions_GetSQLAccess rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Every value is the same text as its field name. These are public module fields rather than
    ''' constants, so they can be assigned at run time, and every reader would then see the new
    ''' name.
    ''' </summary>
    Public APPNAME As String = "APPNAME"
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public EMAILREMOTESERVERID As String = "EMAILREMOTESERVERID"
    Public ISBLOCKSQLACCESS As String = "ISBLOCKSQLACCESS"
    Public LOGINDATETIME As String = "LOGINDATETIME"
    Public LOGINNAME As String = "LOGINNAME"
    Public MACHINENAME As String = "MACHINENAME"
    Public PROCESSID As String = "PROCESSID"
    Public SQLSESSIONID As String = "SQLSESSIONID"
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
