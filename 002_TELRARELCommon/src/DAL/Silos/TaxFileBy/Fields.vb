' Exposes the column names of the TaxFileBy table as public module strings, each holding its own
' name.
Namespace DAL.Silos.TaxFileBy
Public Module Fields

    '//--- Table Structure
    Public TAXFILEBYID As String = "TAXFILEBYID"
    Public TAXFILEBYNAME As String = "TAXFILEBYNAME"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"


End Module
End Namespace
