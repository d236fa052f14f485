' Holds column-name strings as shared module fields, each value spelled exactly as its member
' name, so data-row lookups can name a column without repeating a literal.
Namespace DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod

Public Module Fields

    ''' <summary>
    ''' Member name and string value are kept identical, so changing a value changes which column
    ''' every lookup through that field reads.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public HASTAXCAPITALGAINPROPERTYRENTAL As String = "HASTAXCAPITALGAINPROPERTYRENTAL"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public WINSCREENID As String = "WINSCREENID"

End Module

End Namespace
