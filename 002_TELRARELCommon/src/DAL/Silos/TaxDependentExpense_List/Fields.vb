' Column names of the expense list result set, used as DataRow keys. They are public module fields
' rather than constants, so they can be reassigned at runtime.
Namespace DAL.Silos.TaxDependentExpense_List
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public EXPENSEAMT As String = "EXPENSEAMT"
    Public TAXDEPENDENTEXPENSEID As String = "TAXDEPENDENTEXPENSEID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
    Public TAXDEPENDENTEXPENSEFULLNAME As String = "TAXDEPENDENTEXPENSEFULLNAME"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace
