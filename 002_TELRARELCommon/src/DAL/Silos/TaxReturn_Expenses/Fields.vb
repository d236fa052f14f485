' Holds the column names of the tax-return expense result set as public string fields, so code
' such as CacheItem.ApplyLinq reads DataRow values by name (CLIENTID for row security). Each value
' equals its field name, so a renamed result column must be changed here as well.
Option Strict On
Option Explicit On

Namespace DAL.Silos.TaxReturn_Expenses

  Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public HASTAXRETURNFILE_USMORTGAGEINTEREST As String = "HASTAXRETURNFILE_USMORTGAGEINTEREST"
    Public NONUSEXPENSEYNANSWERID As String = "NONUSEXPENSEYNANSWERID"
    Public USEXPENSEYNANSWERID As String = "USEXPENSEYNANSWERID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public HASTAXEXPENSE_NONUS As String = "HASTAXEXPENSE_NONUS"
    Public HASTAXEXPENSE_US As String = "HASTAXEXPENSE_US"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

  End Module

End Namespace
