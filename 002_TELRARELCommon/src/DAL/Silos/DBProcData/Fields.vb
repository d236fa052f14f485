Namespace DAL.Silos.DBProcData
''' <summary>
''' Column names read from usp_System_GetDBProcData rows.
''' </summary>
Public Module Fields
    Public CACHEEXPIRYMINS As String = "CACHEEXPIRYMINS"
    Public MAXROWS As String = "MAXROWS"
    Public PROCID As String = "PROCID"
    Public QUERYTIMEOUT As String = "QUERYTIMEOUT"
End Module
End Namespace
