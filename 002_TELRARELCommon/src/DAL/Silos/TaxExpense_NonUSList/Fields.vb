' Public string fields whose values equal their own names, used as column keys when reading rows
' of the non-US tax expense list.
Namespace DAL.Silos.TaxExpense_NonUSList
	Public Module Fields

		Public CLIENTID As String = "CLIENTID"
		Public EXPENSEAMT As String = "EXPENSEAMT"
		Public TAXEXPENSEID As String = "TAXEXPENSEID"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
		Public COMPOSITEEXPENSETEXT As String = "COMPOSITEEXPENSETEXT"
		Public CURRENCYCODE As String = "CURRENCYCODE"
		Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"

	End Module
End Namespace
