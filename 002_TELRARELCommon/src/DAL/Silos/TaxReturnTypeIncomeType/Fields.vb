' Holds the column-name strings used to read income type rows by field name, such as ISACTIVE in
' ApplyLinq.
Namespace DAL.Silos.TaxReturnTypeIncomeType
Public Module Fields

    Public INCOMETYPEID As String = "INCOMETYPEID"
    Public ISACTIVE As String = "ISACTIVE"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXRETURNTYPEINCOMETYPEID As String = "TAXRETURNTYPEINCOMETYPEID"
    Public INCOMETYPENAME As String = "INCOMETYPENAME"

End Module
End Namespace
