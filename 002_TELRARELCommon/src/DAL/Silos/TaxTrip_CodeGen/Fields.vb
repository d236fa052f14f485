' Column names of the TaxTrip_CodeGen result set, used to read row values such as the spouse and
' taxpayer flags during filtering.
Namespace DAL.Silos.TaxTrip_CodeGen
Public Module Fields
    Public ARRIVALDATEUSTEXT As String = "ARRIVALDATEUSTEXT"
    Public DEPARTUREDATEUSTEXT As String = "DEPARTUREDATEUSTEXT"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public WORKINGDAYS As String = "WORKINGDAYS"
    Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
    Public ISSPOUSE As String = "ISSPOUSE"
    Public ISTAXPAYER As String = "ISTAXPAYER"


End Module
End Namespace
