' Names the columns of the TaxReturn_VirtualCurrency result table as strings, so row values are
' read by these names rather than by literals.
Namespace DAL.Silos.TaxReturn_VirtualCurrency

 Public Module Fields

  ''' <summary>
  ''' ApplyLinq reads this column as nullable: a null value keeps the row, and otherwise the value
  ''' must be among the WebUID's row-security client IDs.
  ''' </summary>
  Public CLIENTID As String = "CLIENTID"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public VIRTUALCURRENCYNOTES As String = "VIRTUALCURRENCYNOTES"
  Public VIRTUALCURRENCYYNANSWERID As String = "VIRTUALCURRENCYYNANSWERID"
  Public TAXYEAR As String = "TAXYEAR"
  Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
  Public HASTAXRETURNFILE_VIRTUALCURRENCY As String = "HASTAXRETURNFILE_VIRTUALCURRENCY"
  Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
  Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
  Public WINSCREENID As String = "WINSCREENID"
  Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
  Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

 End Module

End Namespace
