' Names the columns of the PFIC tax-return result set as string fields, so lookups share one
' spelling per column. These are public module variables rather than constants, so any code can
' reassign them.
Namespace DAL.Silos.TaxReturn_PFIC
Public Module Fields
    ''' <summary>
    ''' CacheItem.ApplyLinq filters rows on this column against the user's permitted client IDs.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public PFICYNANSWERID As String = "PFICYNANSWERID"

    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public HASTAXPFIC As String = "HASTAXPFIC"
    Public PFICCRITERIAYNANSWERID As String = "PFICCRITERIAYNANSWERID"
    Public PFICSTATEMENTYNANSWERID As String = "PFICSTATEMENTYNANSWERID"

    ' The list of fields below is implicit and can be ignored
    Public VERSIONNO As String = "VERSIONNO"
    Public HASTAXRETURNFILE_PFICSTATEMENT As String = "HASTAXRETURNFILE_PFICSTATEMENT"
    Public HASTAXRETURNFILE_QEFSTATEMENT As String = "HASTAXRETURNFILE_QEFSTATEMENT"
End Module
End Namespace
