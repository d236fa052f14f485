' Column-name strings for this silo's result rows, each value equal to its member name.
Namespace DAL.Silos.TaxExpense_NonUSExpenseSimpleList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public EXPENSEFULLNAME As String = "EXPENSEFULLNAME"
    Public TAXEXPENSEID As String = "TAXEXPENSEID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
