' Column names of TaxReturn_FEIEExpense result rows, used as keys when reading DataRow fields,
' such as CLIENTID in the row-security filter of ApplyLinq.
Namespace DAL.Silos.TaxReturn_FEIEExpense
Public Module Fields

    ''' <summary>
    ''' Compared against the user's permitted client IDs; a null value keeps the row visible.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public FEIEEXPENSEYNANSWERID As String = "FEIEEXPENSEYNANSWERID"
    Public HASTAXEXPENSE_FEIE As String = "HASTAXEXPENSE_FEIE"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public WINSCREENID As String = "WINSCREENID"

End Module
End Namespace
