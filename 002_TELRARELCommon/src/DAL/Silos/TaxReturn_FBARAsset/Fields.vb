' Column-name constants for the TaxReturn_FBARAsset result set, each holding its own member name
' as text. They are declared as public module variables rather than constants, so they can be
' reassigned at run time. CLIENTID is the column read by this silo's row-security filter in
' CacheItem.ApplyLinq.
Namespace DAL.Silos.TaxReturn_FBARAsset
    Public Module Fields
        ''' <summary>
        ''' Used by ApplyLinq to decide which rows a WebUID may see; null values pass the filter.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public FBARASSETYNANSWERID As String = "FBARASSETYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public FOREIGNACCOUNTYNANSWERID As String = "FOREIGNACCOUNTYNANSWERID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public FBARFILEDYNANSWERID As String = "FBARFILEDYNANSWERID"
        Public FBARFILINGREQYNANSWERID As String = "FBARFILINGREQYNANSWERID"
        Public HASTAXRETURNFILE_FINCEN114 As String = "HASTAXRETURNFILE_FINCEN114"
        Public VERSIONNO As String = "VERSIONNO"
        Public USDTOTALHIGHESTPEAKBALANCE As String = "USDTOTALHIGHESTPEAKBALANCE"
        Public USDTOTALYEARENDBALANCE As String = "USDTOTALYEARENDBALANCE"
    End Module
End Namespace
