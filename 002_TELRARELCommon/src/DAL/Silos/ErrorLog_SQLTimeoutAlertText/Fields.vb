Namespace DAL.Silos.ErrorLog_SQLTimeoutAlertText
''' <summary>
''' Column names read from usp_System_GetErrorLog_SQLTimeoutAlertText rows.
''' </summary>
Public Module Fields
    Public FROMDATETIME As String = "FROMDATETIME"
    Public ISALERT As String = "ISALERT"
    Public ISELEVATE As String = "ISELEVATE"
    Public TIMEOUTALERTTEXT As String = "TIMEOUTALERTTEXT"
    Public TODATETIME As String = "TODATETIME"
End Module
End Namespace
