' Names the columns of the non-US vehicle list result, and ApplyLinq reads TAXSELFEMPLOYMENTID to
' filter rows. These are public fields rather than constants, so any code can reassign them.
Namespace DAL.Silos.TaxSelfEmploymentVehicle_NonUSList
Public Module Fields
    Public BUSINESSMILEAGECOUNT As String = "BUSINESSMILEAGECOUNT"
    Public BUSINESSNAME As String = "BUSINESSNAME"
    Public CARSERVICEDATE As String = "CARSERVICEDATE"
    Public COMMUTINGMILEAGECOUNT As String = "COMMUTINGMILEAGECOUNT"
    Public PERSONALMILEAGECOUNT As String = "PERSONALMILEAGECOUNT"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXSELFEMPLOYMENTVEHICLEID As String = "TAXSELFEMPLOYMENTVEHICLEID"
    Public VEHICLENAME As String = "VEHICLENAME"
    Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
End Module
End Namespace
