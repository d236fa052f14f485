Namespace DAL.Silos.DBScheduleJob
''' <summary>
''' Column names read from usp_System_GetDBScheduleJob rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value equals its member name and must match a result column exactly, because DataRow
    ''' lookups by a column name that is missing throw an ArgumentException.
    ''' </summary>
    Public ISIMMEDIATE As String = "ISIMMEDIATE"
    Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
    Public JOBID As String = "JOBID"
    Public JOBNAME As String = "JOBNAME"
    Public OPERATIONSUBTYPEID As String = "OPERATIONSUBTYPEID"
    Public OVERRIDEQUERYTIMEOUT As String = "OVERRIDEQUERYTIMEOUT"
    Public PARAMETERTEXT As String = "PARAMETERTEXT"
    Public REQUESTEDBYUID As String = "REQUESTEDBYUID"
End Module
End Namespace
