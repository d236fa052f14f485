Namespace DAL.Silos.TaxReturn_PropertyIncome
Public Module Fields
    ''' <summary>
    ''' Rows whose value in this column is null always pass the row-security filter.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public HASTAXPROPERTY As String = "HASTAXPROPERTY"
    Public PROPERTYINCOMEYNANSWERID As String = "PROPERTYINCOMEYNANSWERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public HASTAXRETURNFILE_PROPERTYINCOME As String = "HASTAXRETURNFILE_PROPERTYINCOME"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module
End Namespace
