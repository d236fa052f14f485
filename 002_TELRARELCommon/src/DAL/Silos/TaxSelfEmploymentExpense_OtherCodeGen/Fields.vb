' Column names of the result rows; ApplyLinq reads TAXSELFEMPLOYMENTID by this name.
Namespace DAL.Silos.TaxSelfEmploymentExpense_OtherCodeGen
	Public Module Fields
		Public OTHEREXPENSETEXT As String = "OTHEREXPENSETEXT"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
		Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
	End Module
End Namespace
