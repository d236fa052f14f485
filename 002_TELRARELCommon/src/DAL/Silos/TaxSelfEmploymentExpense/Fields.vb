' Lists the column names of the TaxSelfEmploymentExpense result set as shared string fields, so
' code reads DataRow values through one spelling instead of repeated literals; each value equals
' its field name.
Namespace DAL.Silos.TaxSelfEmploymentExpense
Public Module Fields
  ''' <summary>
  ''' The row-security filter in ApplyLinq reads this column, and a name missing from MasterData
  ''' makes row.Field throw.
  ''' </summary>
  Public CLIENTID As String = "CLIENTID"
  Public CURRENCYCODE As String = "CURRENCYCODE"
  Public CURRENCYID As String = "CURRENCYID"
  Public EXPENSEAMT As String = "EXPENSEAMT"
  Public EXPENSETYPEID As String = "EXPENSETYPEID"
  Public OTHEREXPENSETEXT As String = "OTHEREXPENSETEXT"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public TAXSELFEMPLOYMENTEXPENSEFULLNAME As String = "TAXSELFEMPLOYMENTEXPENSEFULLNAME"
  Public TAXSELFEMPLOYMENTEXPENSEID As String = "TAXSELFEMPLOYMENTEXPENSEID"
  Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
  Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
  Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
  Public EXPENSETYPENAME As String = "EXPENSETYPENAME"
  Public BUSINESSNAME As String = "BUSINESSNAME"
  Public ISOTHER As String = "ISOTHER"
  Public EXCHANGERATE As String = "EXCHANGERATE"
  Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
  Public HASPROFORMADATA As String = "HASPROFORMADATA"
  Public PRIORYEAREXPENSEAMTUSD As String = "PRIORYEAREXPENSEAMTUSD"
  Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace
