' Column-name strings for reading rows of the US-state tax payment list by name; they are public
' mutable fields rather than constants.
Namespace DAL.Silos.TaxPayment_USStateList

  Public Module Fields
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public TAXAMT As String = "TAXAMT"
    Public TAXDATE As String = "TAXDATE"
    Public TAXPAYMENTID As String = "TAXPAYMENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public USSTATENAME As String = "USSTATENAME"
    Public PAYMENTBASISTYPENAME As String = "PAYMENTBASISTYPENAME"
    Public TAXPAYMENTTYPENAME As String = "TAXPAYMENTTYPENAME"
  End Module
End Namespace
