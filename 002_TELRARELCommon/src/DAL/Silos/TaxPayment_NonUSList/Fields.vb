' Column names for rows returned by usp_GetTaxPayment_NonUSList, held as public module strings so
' row fields can be read by name instead of by literal.
Namespace DAL.Silos.TaxPayment_NonUSList

Public Module Fields

  Public CURRENCYCODE As String = "CURRENCYCODE"
  Public TAXAMT As String = "TAXAMT"
  Public TAXDATE As String = "TAXDATE"
  Public TAXPAYMENTID As String = "TAXPAYMENTID"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public TAXTYPENAME As String = "TAXTYPENAME"
  Public TSJTYPENAME As String = "TSJTYPENAME"
  Public USDTAXAMT As String = "USDTAXAMT"

  Public COUNTRYNAME As String = "COUNTRYNAME"
  Public TAXPAYMENTTYPENAME As String = "TAXPAYMENTTYPENAME"
  Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"

End Module

End Namespace
