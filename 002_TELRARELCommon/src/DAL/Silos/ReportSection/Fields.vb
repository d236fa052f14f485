Namespace DAL.Silos.ReportSection
''' <summary>
''' Column names read from usp_GetReportSection rows.
''' </summary>
Public Module Fields
    Public REPORTSECTIONID As String = "REPORTSECTIONID"
    Public REPORTSECTIONNAME As String = "REPORTSECTIONNAME"
End Module
End Namespace
