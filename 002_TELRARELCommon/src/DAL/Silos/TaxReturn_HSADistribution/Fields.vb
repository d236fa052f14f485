' Column names of the HSA distribution result set, used to read DataRow fields by name.
Namespace DAL.Silos.TaxReturn_HSADistribution
  Public Module Fields
    ''' <summary>
    ''' ApplyLinq's row-security filter reads this column, and a row whose CLIENTID is null passes
    ''' that filter.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public HSADISTRIBUTIONEXPENSEAMT As String = "HSADISTRIBUTIONEXPENSEAMT" 
    Public HSADISTRIBUTIONYNANSWERID As String = "HSADISTRIBUTIONYNANSWERID" 
    Public TAXRETURNID As String = "TAXRETURNID" 
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID" 
    Public TAXYEAR As String = "TAXYEAR" 
    Public HASTAXRETURNFILE_HSADISTRIBUTION As String = "HASTAXRETURNFILE_HSADISTRIBUTION" 
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY" 
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL" 
    Public WINSCREENID As String = "WINSCREENID" 
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN" 
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME" 
    Public HSADISTRIBUTIONPRIORYEAREXPENSEAMT As String = "HSADISTRIBUTIONPRIORYEAREXPENSEAMT" 
End Module
End Namespace
