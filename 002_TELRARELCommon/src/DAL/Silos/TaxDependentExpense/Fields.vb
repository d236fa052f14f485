' Names the TaxDependentExpense result columns as module-level strings, each equal to its own
' name, so row code reads columns by name.
Namespace DAL.Silos.TaxDependentExpense

Public Module Fields
	Public CURRENCYID As String = "CURRENCYID"
	Public EXPENSEAMT As String = "EXPENSEAMT"
	Public TAXDEPENDENTEXPENSEID As String = "TAXDEPENDENTEXPENSEID"
	Public TAXDEPENDENTID As String = "TAXDEPENDENTID"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TAXDEPENDENTEXPENSEFULLNAME As String = "TAXDEPENDENTEXPENSEFULLNAME"
	''' <summary>
	''' ApplyLinq keeps a row when this column is null or its value is in the web user's row
	''' security client list.
	''' </summary>
	Public CLIENTID As String = "CLIENTID"
	Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
	Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
	Public EXCHANGERATE As String = "EXCHANGERATE"
	Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
	Public TAXDEPENDENTPROVIDERID As String = "TAXDEPENDENTPROVIDERID"
	Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module

End Namespace
