' Holds the column names of the TaxReturn_NonUSSelfEmploymentVehicle result set as shared strings,
' so callers can read DataRow fields by name without spelling the names out each time.
Namespace DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public WINSCREENID As String = "WINSCREENID"
    Public HASTAXSELFEMPLOYMENTVEHICLE_NONUS As String = "HASTAXSELFEMPLOYMENTVEHICLE_NONUS"
End Module
End Namespace
