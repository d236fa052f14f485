' An empty CacheExpiry class for this namespace; it declares no members.
Namespace DAL.Silos.TaxReturn_DataSubmissionReportRequired
    Public Class CacheExpiry

    End Class

End Namespace
