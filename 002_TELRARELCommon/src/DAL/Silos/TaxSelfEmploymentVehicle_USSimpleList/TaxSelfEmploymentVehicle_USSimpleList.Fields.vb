' Column names for the simple list, including CLIENTID, which the row-security filter reads from
' each cached row.
Namespace DAL.Silos.TaxSelfEmploymentVehicle_USSimpleList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public SELFEMPLOYMENTVEHICLEFULLNAME As String = "SELFEMPLOYMENTVEHICLEFULLNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXSELFEMPLOYMENTVEHICLEID As String = "TAXSELFEMPLOYMENTVEHICLEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
