Namespace DAL.Silos.TaxAlimony_PaidSimpleList
	''' <summary>
	''' Column names for the list's data; ApplyLinq filters rows on the CLIENTID column.
	''' </summary>
	Public Module Fields
		Public ALIMONYFULLNAME As String = "ALIMONYFULLNAME"
		Public CLIENTID As String = "CLIENTID"
		Public TAXALIMONYID As String = "TAXALIMONYID"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	End Module
End Namespace
