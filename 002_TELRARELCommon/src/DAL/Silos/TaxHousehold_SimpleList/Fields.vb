' Column names of the TaxHousehold_SimpleList result; ApplyLinq filters rows on CLIENTID for row
' security.
Namespace DAL.Silos.TaxHousehold_SimpleList

	Public Module Fields

		Public CLIENTID As String = "CLIENTID", TAXHOUSEHOLDFULLNAME As String = "TAXHOUSEHOLDFULLNAME", TAXHOUSEHOLDID As String = "TAXHOUSEHOLDID", TAXRETURNID As String = "TAXRETURNID",
			TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

	End Module

End Namespace
