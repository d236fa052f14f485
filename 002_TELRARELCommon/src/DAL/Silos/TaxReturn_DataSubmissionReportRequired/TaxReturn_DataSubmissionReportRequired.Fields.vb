' Column names of the required-report table, each string equal to its field name.
Namespace DAL.Silos.TaxReturn_DataSubmissionReportRequired

	Public Module Fields
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public CLIENTID As String = "CLIENTID"
    End Module

End Namespace
