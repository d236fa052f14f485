' Column names of the CCHClientExportLog result rows, used as keys with DataRow.Field.
' CacheItem.ApplyLinq reads CLIENTEXPORTSTATUSID through this module. Each value is the field's
' own name in upper case.
Namespace DAL.Silos.CCHClientExportLog
Public Module Fields
	Public ADDEDDATETIME As String = "ADDEDDATETIME"
	Public CLIENTEXPORTLOGID As String = "CLIENTEXPORTLOGID"
	Public CLIENTEXPORTSTATUSID As String = "CLIENTEXPORTSTATUSID"
	Public CLIENTEXPORTSTATUSNAME As String = "CLIENTEXPORTSTATUSNAME"
	Public CLIENTID As String = "CLIENTID"
	Public CLIENTNAME As String = "CLIENTNAME"
	Public CLIENTREF As String = "CLIENTREF"
	Public READYTOSENDTOCCHTEXT As String = "READYTOSENDTOCCHTEXT"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public HASERRORMESSAGE As String = "HASERRORMESSAGE"
	Public ERRORMESSAGE As String = "ERRORMESSAGE"
	Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
End Module
End Namespace
