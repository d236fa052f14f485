' Names the columns of the TaxReturn_Dependent result set, so rows are read by these strings, as
' ApplyLinq does with CLIENTID. Each value is spelled exactly as its field name, and DataRow.Field
' lookups with them fail if the table lacks that column.
Namespace DAL.Silos.TaxReturn_Dependent

  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public DEPENDENTYNANSWERID As String = "DEPENDENTYNANSWERID"
    Public SPOUSEDEPENDENTYNANSWERID As String = "SPOUSEDEPENDENTYNANSWERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public HASTAXDEPENDENT As String = "HASTAXDEPENDENT"
    Public HOHCONTRIBUTIONYNANSWERID As String = "HOHCONTRIBUTIONYNANSWERID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public SPOUSEGREENCARDYNANSWERID_ISNO As String = "SPOUSEGREENCARDYNANSWERID_ISNO"
    Public SPOUSENATIONALITYTYPEID_ISOTHER As String = "SPOUSENATIONALITYTYPEID_ISOTHER"
    Public INCLSPOUSE_ISNOTNO As String = "INCLSPOUSE_ISNOTNO"
  End Module

End Namespace
