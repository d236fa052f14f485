' Names the result columns of the TaxHousehold_List procedure, so callers read DataTable fields
' through these shared strings instead of literals; each value equals its field name.
Namespace DAL.Silos.TaxHousehold_List

	Public Module Fields

		Public COMPOSITERELATIONSHIPTEXT As String = "COMPOSITERELATIONSHIPTEXT", FIRSTNAME As String = "FIRSTNAME", HOUSEHOLDDAYS As String = "HOUSEHOLDDAYS", LASTNAME As String = "LASTNAME", TAXHOUSEHOLDID As String = "TAXHOUSEHOLDID",
			TAXRETURNID As String = "TAXRETURNID", TSJTYPENAME As String = "TSJTYPENAME",
			QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME", TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

	End Module

End Namespace
