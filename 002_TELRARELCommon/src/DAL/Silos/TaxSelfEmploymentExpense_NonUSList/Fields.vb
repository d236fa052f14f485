' Names the columns of the TaxSelfEmploymentExpense_NonUSList result set as string fields whose
' values equal their names.
Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSList
Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public EXPENSEAMT As String = "EXPENSEAMT"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public TAXSELFEMPLOYMENTEXPENSEID As String = "TAXSELFEMPLOYMENTEXPENSEID"
  Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
  Public COMPOSITEEXPENSETEXT As String = "COMPOSITEEXPENSETEXT"
  Public CURRENCYCODE As String = "CURRENCYCODE"
  Public BUSINESSNAME As String = "BUSINESSNAME"
  ''' <summary>
  ''' ApplyLinq compares this column with the requested TaxSelfEmploymentID.
  ''' </summary>
  Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
  Public PRIORYEAREXPENSEAMTUSD As String = "PRIORYEAREXPENSEAMTUSD"
  Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace
