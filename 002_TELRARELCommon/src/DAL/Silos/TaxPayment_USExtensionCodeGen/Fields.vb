' Column-name strings for the extension result set; ApplyLinq reads ISIRS and ISUSSTATE through
' them when filtering rows.
Namespace DAL.Silos.TaxPayment_USExtensionCodeGen

  Public Module Fields
    Public ISIRS As String = "ISIRS"
    Public ISSPOUSE As String = "ISSPOUSE"
    Public ISUSSTATE As String = "ISUSSTATE"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USSTATECODE As String = "USSTATECODE"
    Public TAXDATEUSTEXT As String = "TAXDATEUSTEXT"
    Public USDTAXAMT As String = "USDTAXAMT"
  End Module
End Namespace
