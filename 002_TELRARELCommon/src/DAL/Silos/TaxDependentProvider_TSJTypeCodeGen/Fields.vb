' Column names of the procedure's result set, used when reading rows; for example, the IsActive
' filter reads ISACTIVE.
Namespace DAL.Silos.TaxDependentProvider_TSJTypeCodeGen
  Public Module Fields
    Public ENTITYID As String = "ENTITYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPEID As String = "TSJTYPEID"
    Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
    Public ISACTIVE As String = "ISACTIVE"
  End Module
End Namespace
