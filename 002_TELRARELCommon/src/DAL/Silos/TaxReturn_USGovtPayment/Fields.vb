' Column-name constants for TaxReturn_USGovtPayment result rows, each holding its own name as
' text, so row lookups such as the CLIENTID filter in CacheItem.ApplyLinq share one spelling.
Namespace DAL.Silos.TaxReturn_USGovtPayment

    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public USGOVTPAYMENTYNANSWERID As String = "USGOVTPAYMENTYNANSWERID"
        Public HASTAXRETURNFILE_USGOVTPAYMENT As String = "HASTAXRETURNFILE_USGOVTPAYMENT"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

    End Module

End Namespace
