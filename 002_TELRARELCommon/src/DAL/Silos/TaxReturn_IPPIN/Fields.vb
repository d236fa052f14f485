' Column names of the TaxReturn_IPPIN result rows, held as strings so code reads fields by name,
' as CacheItem.ApplyLinq does with CLIENTID.
Namespace DAL.Silos.TaxReturn_IPPIN
    Public Module Fields
        ''' <summary>
        ''' Matched against the user's row-security client IDs in ApplyLinq, where rows with a null
        ''' value here pass the filter.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
        Public IPPIN As String = "IPPIN"
        Public IPPINYNANSWERID As String = "IPPINYNANSWERID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public SPOUSEIPPIN As String = "SPOUSEIPPIN"
        Public SPOUSEIPPINYNANSWERID As String = "SPOUSEIPPINYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNTYPEFULLNAME As String = "TAXRETURNTYPEFULLNAME"
    End Module
End Namespace
