' Names the columns of the TaxReturn_AlimonyPaid data, each value equal to its field name, so rows
' are read by these names rather than literals; CLIENTID drives the per-user filter in ApplyLinq.
Namespace DAL.Silos.TaxReturn_AlimonyPaid

Public Module Fields

#Region "Public Fields"

    Public ALIMONYPAIDYNANSWERID As String = "ALIMONYPAIDYNANSWERID"
    Public CLIENTID As String = "CLIENTID"
    Public HASTAXALIMONY_PAID As String = "HASTAXALIMONY_PAID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

#End Region

End Module

End Namespace
