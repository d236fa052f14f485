' Column names of the simple dividend list table; CLIENTID is the column ApplyLinq filters on
' under row security.
Namespace DAL.Silos.TaxDividend_USSimpleList
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public TAXDIVIDENDFULLNAME As String = "TAXDIVIDENDFULLNAME"
        Public TAXDIVIDENDID As String = "TAXDIVIDENDID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    End Module
End Namespace
