' Column names for FEIE expense simple list rows; ApplyLinq filters these rows on CLIENTID.
Namespace DAL.Silos.TaxExpense_FEIEExpenseSimpleList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public EXPENSEFULLNAME As String = "EXPENSEFULLNAME"
    Public TAXEXPENSEID As String = "TAXEXPENSEID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
