' Holds column names for the self-employment vehicle list, each string equal to its member name,
' so row fields can be read by name without repeated literals; unlike the simple list's names, it
' has no CLIENTID entry.
Namespace DAL.Silos.TaxSelfEmploymentVehicle_USList
Public Module Fields
    Public BUSINESSMILEAGECOUNT As String = "BUSINESSMILEAGECOUNT"
    Public BUSINESSNAME As String = "BUSINESSNAME"
    Public CARSERVICEDATE As String = "CARSERVICEDATE"
    Public COMMUTINGMILEAGECOUNT As String = "COMMUTINGMILEAGECOUNT"
    Public PERSONALMILEAGECOUNT As String = "PERSONALMILEAGECOUNT"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
    Public TAXSELFEMPLOYMENTVEHICLEID As String = "TAXSELFEMPLOYMENTVEHICLEID"
    Public VEHICLENAME As String = "VEHICLENAME"
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
