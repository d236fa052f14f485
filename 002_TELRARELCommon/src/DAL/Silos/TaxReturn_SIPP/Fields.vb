' Column-name constants for TaxReturn_SIPP result rows, read by row lookups such as the client
' filter in CacheItem.ApplyLinq.
Namespace DAL.Silos.TaxReturn_SIPP
    Public Module Fields
        ''' <summary>
        ''' ApplyLinq matches this column against the user's allowed client IDs, so renaming it
        ''' changes which rows a user can see.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public SIPPNOTES As String = "SIPPNOTES"
        Public SIPPYNANSWERID As String = "SIPPYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public VERSIONNO As String = "VERSIONNO"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module
End Namespace
