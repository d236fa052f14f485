Namespace DAL.Silos.TaxReturnTypeTaxPeriod
''' <summary>
''' These are the column names in the tax period result, read with Field(Of T).
''' </summary>
Public Module Fields

    Public ISACTIVE As String = "ISACTIVE"
    Public TAXPERIODID As String = "TAXPERIODID"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXRETURNTYPETAXPERIODID As String = "TAXRETURNTYPETAXPERIODID" 'This is also the name of the stored procedure parameter which is output
    Public TAXPERIODNAME As String = "TAXPERIODNAME"

End Module
End Namespace
