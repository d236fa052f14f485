' Column names read from TaxReturn_SubTitleList rows, including the CLIENTID filter column.
Namespace DAL.Silos.TaxReturn_SubTitleList
Public Module Fields
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    Public CLIENTID As String = "CLIENTID"
End Module
End Namespace
