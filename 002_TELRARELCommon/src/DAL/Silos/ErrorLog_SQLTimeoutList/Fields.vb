Namespace DAL.Silos.ErrorLog_SQLTimeoutList
''' <summary>
''' Column names read from usp_System_GetErrorLog_SQLTimeoutList rows.
''' </summary>
Public Module Fields
    Public ERRORLOG_SQLTIMEOUTLISTID As String = "ERRORLOG_SQLTIMEOUTLISTID"
    Public ERRORLOG_SQLTIMEOUTLISTNAME As String = "ERRORLOG_SQLTIMEOUTLISTNAME"
End Module
End Namespace
