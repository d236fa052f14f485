Namespace DAL.Silos.ErrorLog
''' <summary>
''' Column names read from usp_System_GetErrorLog rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Public module fields, not constants, so any code can reassign them; ApplyLinq compares
    ''' ERRORLOGID with the requested ID to narrow the copied rows to one error.
    ''' </summary>
    Public ERRORLOGID As String = "ERRORLOGID"
    Public ERRORLOGNAME As String = "ERRORLOGNAME"
    Public EVENTNAME As String = "EVENTNAME"
    Public ERRORTYPENAME As String = "ERRORTYPENAME"
    Public ERRORTEXT As String = "ERRORTEXT"
    Public ERRORNUMBER As String = "ERRORNUMBER"
    Public STACKTRACE As String = "STACKTRACE"
    Public PARAMETERTEXT As String = "PARAMETERTEXT"
    Public USERNAME As String = "USERNAME"
    Public MACHINENAME As String = "MACHINENAME"
    Public APPNAME As String = "APPNAME"
    Public APPVERSION As String = "APPVERSION"
    Public SCREENNAME As String = "SCREENNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
End Module
End Namespace
