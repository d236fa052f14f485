' Column names of the KPIReportStatus result set, for reading rows by name.
Namespace DAL.Silos.KPIReportStatus

    Public Module Fields
        Public KPIREPORTSTATUSID As String = "KPIREPORTSTATUSID"
        Public KPIREPORTSTATUSNAME As String = "KPIREPORTSTATUSNAME"
    End Module

End Namespace
