' Names the columns of the vehicle result, and ApplyLinq reads ISACTIVE, ISNOTACTIVE and
' TAXSELFEMPLOYMENTID from it. They are assignable public fields, not constants.
Namespace DAL.Silos.TaxSelfEmploymentVehicle_CodeGen
Public Module Fields
    Public BUSINESSMILEAGECOUNT As String = "BUSINESSMILEAGECOUNT"
    Public COMMUTINGMILEAGECOUNT As String = "COMMUTINGMILEAGECOUNT"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTACTIVE As String = "ISNOTACTIVE"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
    Public VEHICLENAME As String = "VEHICLENAME"
    Public CARSERVICEDATEUSTEXT As String = "CARSERVICEDATEUSTEXT"
End Module
End Namespace
