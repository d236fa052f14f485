' Column names of TaxType rows; TAXTYPEID drives the ApplyLinq filter.
Namespace DAL.Silos.TaxType
Public Module Fields
    Public TAXTYPEID As String = "TAXTYPEID"
    Public TAXTYPENAME As String = "TAXTYPENAME"
End Module

End Namespace
