' Column names of the TaxReturn_NonUSFund result set, used as keys in Field(Of T) lookups such as
' the CLIENTID filter in ApplyLinq.
Namespace DAL.Silos.TaxReturn_NonUSFund
Public Module Fields
  ''' <summary>
  ''' These are Public fields, not constants, so any code can reassign them at run time.
  ''' </summary>
  Public CLIENTID As String = "CLIENTID"
  Public NONUSFUNDNOTES As String = "NONUSFUNDNOTES"
  Public NONUSFUNDYNANSWERID As String = "NONUSFUNDYNANSWERID"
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
