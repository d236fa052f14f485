Namespace DAL.Silos.TaxReturn_USRetirement
''' <summary>
''' Column names read from usp_GetTaxReturn_USRetirement rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' ApplyLinq's row-security filter reads this column; a row whose CLIENTID is null is kept for
    ''' every WebUID.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public USRETIREMENTYNANSWERID As String = "USRETIREMENTYNANSWERID"
End Module
End Namespace
