' Names the procedure's result columns as strings; ApplyLinq reads CLIENTID by this name when
' filtering rows by client.
Namespace DAL.Silos.TaxReturn_CapitalGainPropertyImprovement
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public WINSCREENID As String = "WINSCREENID"
    Public HASTAXCAPITALGAINPROPERTYIMPROVEMENT As String = "HASTAXCAPITALGAINPROPERTYIMPROVEMENT"
End Module
End Namespace
