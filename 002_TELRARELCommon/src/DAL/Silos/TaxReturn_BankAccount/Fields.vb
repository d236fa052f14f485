' Column names of the TaxReturn_BankAccount result table, used as keys when reading fields from
' its DataRows.
Namespace DAL.Silos.TaxReturn_BankAccount
  Public Module Fields
    ''' <summary>
    ''' ApplyLinq keeps rows whose CLIENTID is Nothing or is in the web user's row-security client
    ''' list.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USBANKACCOUNTNO As String = "USBANKACCOUNTNO"
    Public USBANKACCOUNTTYPEID As String = "USBANKACCOUNTTYPEID"
    Public USBANKROUTINGNO As String = "USBANKROUTINGNO"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public USBANKYNANSWERID As String = "USBANKYNANSWERID"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
  End Module
End Namespace
