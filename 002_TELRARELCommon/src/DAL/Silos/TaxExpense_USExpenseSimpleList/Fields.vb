' Names of the columns read from US expense list rows; ApplyLinq filters rows on CLIENTID.
Namespace DAL.Silos.TaxExpense_USExpenseSimpleList
	Public Module Fields

		Public CLIENTID As String = "CLIENTID"
		Public EXPENSEFULLNAME As String = "EXPENSEFULLNAME"
		Public TAXEXPENSEID As String = "TAXEXPENSEID"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

	End Module
End Namespace
