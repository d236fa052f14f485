' Column names of the TaxTrip_List result set; ApplyLinq reads CLIENTID through this module when
' applying row security to each row.
Namespace DAL.Silos.TaxTrip_List
Public Module Fields
    Public ARRIVALDATE As String = "ARRIVALDATE"
    Public CLIENTID As String = "CLIENTID"
    Public DEPARTUREDATE As String = "DEPARTUREDATE"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXTRIPID As String = "TAXTRIPID"
    Public USDAYS As String = "USDAYS"
    Public WORKINGDAYS As String = "WORKINGDAYS"
    Public TAXTRIPFULLNAME As String = "TAXTRIPFULLNAME"
    Public TSJTYPENAME As String = "TSJTYPENAME"


End Module
End Namespace
