' Names the data columns of the alimony-received result set as string values, so callers can read
' fields by name. These are public variables rather than constants, so reassigning one changes it
' for every user of the module.
Namespace DAL.Silos.TaxReturn_AlimonyReceived

Public Module Fields 
    Public ALIMONYRECEIVEDYNANSWERID As String = "ALIMONYRECEIVEDYNANSWERID"
    Public CLIENTID As String = "CLIENTID"
    Public HASTAXALIMONY_RECEIVED As String = "HASTAXALIMONY_RECEIVED"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public WINSCREENID As String = "WINSCREENID"

    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module
End Namespace
