' Holds column-name strings for tax return property improvement data, each set to its own
' identifier, so callers can read DataRow fields by name without repeating literals.
Namespace DAL.Silos.TaxReturn_PropertyImprovement

    Public Module Fields

        Public HASTAXPROPERTYIMPROVEMENT As String = "HASTAXPROPERTYIMPROVEMENT"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXYEAR As String = "TAXYEAR"
        Public CLIENTID As String = "CLIENTID"


    End Module

End Namespace
