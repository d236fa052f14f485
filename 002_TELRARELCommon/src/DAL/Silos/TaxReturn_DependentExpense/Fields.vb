' Holds the column-name constants used to read fields from TaxReturn_DependentExpense query
' results, such as the CLIENTID column that ApplyLinq filters on. The names must match the column
' names the procedure returns.
Namespace DAL.Silos.TaxReturn_DependentExpense
''' <summary>
''' Defines a set of string constants for the TaxReturn_DependentExpense rootname fields
''' </summary>
Public Module Fields

  Public CLIENTID As String = "CLIENTID"
  Public DEPENDENTEXPENSEYNANSWERID As String = "DEPENDENTEXPENSEYNANSWERID"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public HASTAXDEPENDENTEXPENSE As String = "HASTAXDEPENDENTEXPENSE"
  Public TAXYEAR As String = "TAXYEAR"
  Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
  Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
  Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
  Public WINSCREENID As String = "WINSCREENID"
  Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
  Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
  Public HASTAXDEPENDENTPROVIDER As String = "HASTAXDEPENDENTPROVIDER"

End Module
End Namespace
