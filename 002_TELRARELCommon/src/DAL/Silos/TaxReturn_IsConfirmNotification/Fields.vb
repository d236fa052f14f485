Namespace DAL.Silos.TaxReturn_IsConfirmNotification
''' <summary>
''' Column names read from usp_GetTaxReturn_IsConfirmNotification rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value repeats its identifier's spelling. These are Public shared variables, not Const,
    ''' so an assignment from any code changes the column name that every reader of this module
    ''' looks up.
    ''' </summary>
    Public CLIENTNAME As String = "CLIENTNAME"
    Public COMPOSITEEMAILREMOTESERVERID As String = "COMPOSITEEMAILREMOTESERVERID"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public OFFICENAME As String = "OFFICENAME"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSNAME As String = "TAXRETURNSTATUSNAME"
    Public TAXRETURNTYPENAME As String = "TAXRETURNTYPENAME"
    Public TAXYEAR As String = "TAXYEAR"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
End Module
End Namespace
