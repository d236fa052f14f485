' Column-name strings for this silo's result rows, so row lookups use one shared spelling.
' ApplyLinq in CacheItem reads CLIENTID to filter rows for a user.
Namespace DAL.Silos.TaxReturn_NonUSUnemploymentBenefit
Public Module Fields
    ''' <summary>
    ''' Compared against row security client IDs when filtering rows.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public NONUSUNEMPLOYMENTBENEFITYNANSWERID As String = "NONUSUNEMPLOYMENTBENEFITYNANSWERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public HASTAXUNEMPLOYMENTBENEFIT As String = "HASTAXUNEMPLOYMENTBENEFIT"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module
End Namespace
