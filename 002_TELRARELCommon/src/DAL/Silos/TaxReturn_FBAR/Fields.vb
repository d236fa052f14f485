' Column-name constants for the TaxReturn_FBAR result set, each holding its own member name as
' text. CLIENTID is the column that CacheItem.ApplyLinq reads for row-security filtering.
Namespace DAL.Silos.TaxReturn_FBAR
    Public Module Fields
        ''' <summary>
        ''' The filter keeps rows whose value here is null or in the user's allowed client list.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public HASTAXFBAR As String = "HASTAXFBAR"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public WINSCREENID As String = "WINSCREENID"
        Public HASTAXRETURNFILE_FFASTATEMENT As String = "HASTAXRETURNFILE_FFASTATEMENT"
    End Module
End Namespace
