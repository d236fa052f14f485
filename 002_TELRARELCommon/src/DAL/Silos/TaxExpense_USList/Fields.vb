' Public string fields hold column names, each equal to its own field name, so callers can name
' columns without literal strings. They are mutable fields, not constants.
Namespace DAL.Silos.TaxExpense_USList
Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public EXPENSEAMT As String = "EXPENSEAMT"
    Public TAXEXPENSEID As String = "TAXEXPENSEID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
    Public COMPOSITEEXPENSETEXT As String = "COMPOSITEEXPENSETEXT"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace
