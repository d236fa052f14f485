' Column names of the TaxReturn_USInterest result set, used as keys in DataRow.Field lookups such
' as the CLIENTID filter in CacheItem.ApplyLinq. They are public module fields rather than
' constants, so any assignment to one changes every lookup that uses it.
Namespace DAL.Silos.TaxReturn_USInterest
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public USINTERESTYNANSWERID As String = "USINTERESTYNANSWERID"
        Public HASTAXRETURNFILE_USINTEREST As String = "HASTAXRETURNFILE_USINTEREST"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public VERSIONNO As String = "VERSIONNO"
        Public USINTERESTFORM1099ANSWERTYPEID As String = "USINTERESTFORM1099ANSWERTYPEID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public HASTAXINTEREST_US As String = "HASTAXINTEREST_US"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module
End Namespace
