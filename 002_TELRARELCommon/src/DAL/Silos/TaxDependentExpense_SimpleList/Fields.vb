' Column names for this list's data; CacheItem filters rows by the CLIENTID entry.
Namespace DAL.Silos.TaxDependentExpense_SimpleList
Public Module Fields

  Public CLIENTID As String = "CLIENTID"
  Public TAXDEPENDENTEXPENSEFULLNAME As String = "TAXDEPENDENTEXPENSEFULLNAME"
  Public TAXDEPENDENTEXPENSEID As String = "TAXDEPENDENTEXPENSEID"
  Public TAXRETURNID As String = "TAXRETURNID"

End Module
End Namespace
