' Holds the column names of TaxEmployer_SimpleList rows. ApplyLinq filters rows on CLIENTID
' against the user's client IDs, and on TAXEMPLOYERID and TAXRETURNID against the requested
' values. The extended names are not produced by the procedure.
Namespace DAL.Silos.TaxEmployer_SimpleList
Public Module Fields
	Public CLIENTID As String = "CLIENTID"
	Public EMPLOYERNAME As String = "EMPLOYERNAME"
	Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
	Public TAXRETURNID As String = "TAXRETURNID"

	'---------------------------------------------------------------
	'Concatenated foreign Key Fields
	'---------------------------------------------------------------

	'---------------------------------------------------------------
	'Extended Fields (Not in database or procedure)
	'---------------------------------------------------------------
	Public EMPLOYERFULLNAME As String = "EMPLOYERFULLNAME"
	Public DEFAULTCURRENCYID As String = "DEFAULTCURRENCYID"

	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
