' Column names read from TaxDividend_CodeGen rows; ApplyLinq uses ISACTIVE for its active-only
' filter.
Namespace DAL.Silos.TaxDividend_CodeGen

	Public Module Fields

		Public PAYERNAME As String = "PAYERNAME"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
		Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
		Public ISACTIVE As String = "ISACTIVE"
		Public USDDIVIDENDAMT As String = "USDDIVIDENDAMT"

	End Module

End Namespace
