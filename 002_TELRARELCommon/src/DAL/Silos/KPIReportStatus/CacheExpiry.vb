' Declares an empty CacheExpiry class for KPIReportStatus, with no members.
Namespace DAL.Silos.KPIReportStatus

    Public Class CacheExpiry

    End Class
End Namespace
