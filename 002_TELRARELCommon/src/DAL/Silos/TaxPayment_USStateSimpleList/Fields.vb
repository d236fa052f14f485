' Column-name constants for this result set; CLIENTID is the column the row-security filter reads.
Namespace DAL.Silos.TaxPayment_USStateSimpleList

    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXPAYMENTFULLNAME As String = "TAXPAYMENTFULLNAME"
        Public TAXPAYMENTID As String = "TAXPAYMENTID"
        Public TAXRETURNID As String = "TAXRETURNID"

    End Module

End Namespace
