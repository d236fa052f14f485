' Public string values, each equal to its own identifier, naming fields of this refund silo's
' data.
Namespace DAL.Silos.TaxPayment_USStateRefundCodeGen
  
  Public Module Fields
    Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
    Public PAGENO As String = "PAGENO"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDTAXAMT As String = "USDTAXAMT"
    Public USSTATECODE As String = "USSTATECODE"
  End Module

End Namespace
