Namespace DAL.Silos.TaxReturn_USSelfEmploymentExpense
''' <summary>
''' Column names read from usp_GetTaxReturn_USSelfEmploymentExpense rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' CacheItem.ApplyLinq matches this column against the requested TaxReturnID, reading it as
    ''' Integer?, so a row with a null value never matches a given ID.
    ''' </summary>
    Public TAXRETURNID As String = "TAXRETURNID"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
    Public HASTAXSELFEMPLOYMENTEXPENSE_US As String = "HASTAXSELFEMPLOYMENTEXPENSE_US"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
End Module
End Namespace
