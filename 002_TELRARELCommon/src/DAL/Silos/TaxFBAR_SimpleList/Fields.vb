' Column-name constants for the TaxFBAR_SimpleList result set, used for row lookups such as the
' CLIENTID filter.
Namespace DAL.Silos.TaxFBAR_SimpleList

Public Module Fields
    Public TAXFBARID As String = "TAXFBARID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public FBARFULLNAME As String = "FBARFULLNAME"

    Public CLIENTID As String = "CLIENTID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module

End Namespace
