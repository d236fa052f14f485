' Column names used to read fields from caption list result rows.
Namespace DAL.Silos.TaxReturnTypeCaption_List
Public Module Fields
    'Field Name declarations
    Public CAPTION As String = "CAPTION"
    Public SCREENCONTROLID As String = "SCREENCONTROLID"
    Public CELLID As String = "CELLID"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"

End Module
End Namespace
