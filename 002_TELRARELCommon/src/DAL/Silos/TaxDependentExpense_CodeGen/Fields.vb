' Column names used as keys when reading DataRow fields of this result set, as ApplyLinq does for
' the provider ID.
Namespace DAL.Silos.TaxDependentExpense_CodeGen
  Public Module Fields
    Public TAXDEPENDENTPROVIDERID As String = "TAXDEPENDENTPROVIDERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public DEPENDENTFIRSTNAMEANDMIDDLEINITIAL As String = "DEPENDENTFIRSTNAMEANDMIDDLEINITIAL"
    Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
  End Module
End Namespace
