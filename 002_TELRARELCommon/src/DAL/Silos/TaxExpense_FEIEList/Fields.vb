' Column-name strings for this silo's result rows; each value equals its member name, so callers
' can read DataRow fields without literals.
Namespace DAL.Silos.TaxExpense_FEIEList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public EXPENSEAMT As String = "EXPENSEAMT"
    Public TAXEXPENSEID As String = "TAXEXPENSEID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
    Public COMPOSITEEXPENSETEXT As String = "COMPOSITEEXPENSETEXT"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace
