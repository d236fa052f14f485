' Column names of the dividend list result table. They are public module variables rather than
' constants, so any code can reassign them at run time.
Namespace DAL.Silos.TaxDividend_USList
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public DIVIDENDAMT As String = "DIVIDENDAMT"
        Public PAYERNAME As String = "PAYERNAME"
        Public TAXAMT As String = "TAXAMT"
        Public TAXDIVIDENDID As String = "TAXDIVIDENDID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TSJTYPENAME As String = "TSJTYPENAME"
        Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    End Module
End Namespace
