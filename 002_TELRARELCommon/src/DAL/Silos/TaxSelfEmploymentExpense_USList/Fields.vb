' Column-name constants for the US self-employment expense list result, so code can read DataTable
' columns by name without repeating literals; each value equals its member name.
Namespace DAL.Silos.TaxSelfEmploymentExpense_USList
Public Module Fields
Public EXPENSEAMT As String = "EXPENSEAMT"
Public TAXRETURNID As String = "TAXRETURNID"
Public TAXSELFEMPLOYMENTEXPENSEID As String = "TAXSELFEMPLOYMENTEXPENSEID"
Public COMPOSITEEXPENSETEXT As String = "COMPOSITEEXPENSETEXT"
Public BUSINESSNAME As String = "BUSINESSNAME"
Public CURRENCYCODE As String = "CURRENCYCODE"
Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
Public PRIORYEAREXPENSEAMTUSD As String = "PRIORYEAREXPENSEAMTUSD"
End Module
End Namespace
