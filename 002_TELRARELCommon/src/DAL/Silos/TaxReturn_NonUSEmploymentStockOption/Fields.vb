' Holds column-name strings for this result set, used to read row values by name. ApplyLinq uses
' CLIENTID for its row-security filter. The strings are public mutable fields, so changing one
' affects every reader.
Namespace DAL.Silos.TaxReturn_NonUSEmploymentStockOption
   Public Module Fields
      Public CLIENTID As String = "CLIENTID"
      Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
      Public TAXRETURNID As String = "TAXRETURNID"
      Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
      Public VERSIONNO As String = "VERSIONNO"
      Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
      Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
      Public TAXYEAR As String = "TAXYEAR"
      Public WINSCREENID As String = "WINSCREENID"
      Public HASTAXEMPLOYMENTSTOCKOPTION_NONUS As String = "HASTAXEMPLOYMENTSTOCKOPTION_NONUS"
   End Module
End Namespace
