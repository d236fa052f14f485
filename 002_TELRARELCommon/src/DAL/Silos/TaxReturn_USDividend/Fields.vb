' Column names of the US dividend tax return result set, used as keys for DataRow.Field lookups
' such as the CLIENTID check in CacheItem.ApplyLinq.
Namespace DAL.Silos.TaxReturn_USDividend
Public Module Fields
  ''' <summary>
  ''' Row filtering in ApplyLinq uses this column, and rows where it is null are kept for every
  ''' user.
  ''' </summary>
  Public CLIENTID As String = "CLIENTID"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public USDIVIDENDYNANSWERID As String = "USDIVIDENDYNANSWERID"
  Public HASTAXRETURNFILE_USDIVIDEND As String = "HASTAXRETURNFILE_USDIVIDEND"
  Public TAXYEAR As String = "TAXYEAR"
  Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
  Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
  Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
  Public VERSIONNO As String = "VERSIONNO"
  Public WINSCREENID As String = "WINSCREENID"
  Public USDIVIDENDFORM1099ANSWERTYPEID As String = "USDIVIDENDFORM1099ANSWERTYPEID"
  Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
  Public HASTAXDIVIDEND_US As String = "HASTAXDIVIDEND_US"
  Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module
End Namespace
