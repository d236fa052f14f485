' Column names for usp_GetTaxPayment_NonUSSimpleList rows; ApplyLinq reads CLIENTID for row
' security.
Namespace DAL.Silos.TaxPayment_NonUSSimpleList

Public Module Fields

  Public CLIENTID As String = "CLIENTID"
  Public TAXPAYMENTFULLNAME As String = "TAXPAYMENTFULLNAME"
  Public TAXPAYMENTID As String = "TAXPAYMENTID"
  Public TAXRETURNID As String = "TAXRETURNID"

End Module

End Namespace
