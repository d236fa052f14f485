' Names the columns read from tax return household rows, so lookups such as the CLIENTID filter in
' ApplyLinq share one spelling.
Namespace DAL.Silos.TaxReturn_Household
    ''' <summary>
    ''' These are public variables rather than constants, so any code can reassign them at run time.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public HOUSEHOLDYNANSWERID As String = "HOUSEHOLDYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public HASTAXHOUSEHOLD As String = "HASTAXHOUSEHOLD"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module
End Namespace
