' Column-name constants for the simple expense list result, read by ApplyLinq's row filters and by
' callers; each value equals its member name.
Namespace DAL.Silos.TaxSelfEmploymentExpense_USSimpleList
Public Module Fields
Public CLIENTID As String = "CLIENTID"
Public TAXRETURNID As String = "TAXRETURNID"
Public TAXSELFEMPLOYMENTEXPENSEID As String = "TAXSELFEMPLOYMENTEXPENSEID"
Public EXPENSETYPEID As String = "EXPENSETYPEID"
Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
Public EXPENSETYPENAME As String = "EXPENSETYPENAME"
Public PRIORYEAREXPENSEAMTUSD As String = "PRIORYEAREXPENSEAMTUSD"
Public EXPENSEAMTTEXT As String = "EXPENSEAMTTEXT"
End Module
End Namespace
