' Lists the column names of the self-employment list result as public string fields, each equal to
' its own name, so callers can index result rows without repeating literals. These are fields, not
' constants, so any code can change them at run time.
Imports TELRAREL.Common.DAL.Framework

Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmployment_USList
   Public Module Fields
      Public BUSINESSSQFT As String = "BUSINESSSQFT"
      Public HOMESQFT As String = "HOMESQFT"
      Public INCOME As String = "INCOME"
      Public LOCALTAX As String = "LOCALTAX"
      Public STARTDATE As String = "STARTDATE"
      Public TAXRETURNID As String = "TAXRETURNID"
      Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
      Public TSJTYPENAME As String = "TSJTYPENAME"
      Public SHORTADDRESS As String = "SHORTADDRESS"
      Public CURRENCYCODE As String = "CURRENCYCODE"
      Public EXPENSE_YNANSWERNAME As String = "EXPENSE_YNANSWERNAME"
      Public USSTATECODE As String = "USSTATECODE"
      Public COMPOSITEBUSINESSACTIVITYNAME As String = "COMPOSITEBUSINESSACTIVITYNAME"
      Public COMPOSITEBUSINESSNAME As String = "COMPOSITEBUSINESSNAME"
      Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
      Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
   End Module

End Namespace
