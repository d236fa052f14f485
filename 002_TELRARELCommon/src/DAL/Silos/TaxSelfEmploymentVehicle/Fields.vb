' Names the columns of TaxSelfEmploymentVehicle rows as strings, each equal to its member name;
' CacheItem's row filter reads CLIENTID from here.
Namespace DAL.Silos.TaxSelfEmploymentVehicle
    ''' <summary>
    ''' Members are public String fields rather than constants, so assigning to one changes the
    ''' column name for every reader.
    ''' </summary>
    Public Module Fields
        Public BUSINESSMILEAGECOUNT As String = "BUSINESSMILEAGECOUNT"
        Public CARSERVICEDATE As String = "CARSERVICEDATE"
        Public CLIENTID As String = "CLIENTID"
        Public COMMUTINGMILEAGECOUNT As String = "COMMUTINGMILEAGECOUNT"
        Public PERSONALMILEAGECOUNT As String = "PERSONALMILEAGECOUNT"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
        Public TAXSELFEMPLOYMENTVEHICLEID As String = "TAXSELFEMPLOYMENTVEHICLEID"
        Public VEHICLENAME As String = "VEHICLENAME"
        Public SELFEMPLOYMENTVEHICLEFULLNAME As String = "SELFEMPLOYMENTVEHICLEFULLNAME"

        Public HASPROFORMADATA As String = "HASPROFORMADATA"
        Public HASNOPROFORMADATA As String = "HASNOPROFORMADATA"

    End Module
End Namespace
