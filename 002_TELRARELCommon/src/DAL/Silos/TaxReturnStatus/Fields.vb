' Column names for tax return status rows, each value equal to its member name.
Namespace DAL.Silos.TaxReturnStatus
    Public Module Fields
        Public TAXRETURNSTATUSID As String = "TAXRETURNSTATUSID"
        Public TAXRETURNSTATUSNAME As String = "TAXRETURNSTATUSNAME"
    End Module
End Namespace
