' Defines the column names of the change-log report list as public string constants for code that
' reads its rows.
Namespace DAL.Silos.ChangeLog_ReportList
Public Module Fields
	Public ADDEDTEXT As String = "ADDEDTEXT"
	Public CHANGELOGTYPENAME As String = "CHANGELOGTYPENAME"
	Public CHANGETEXT As String = "CHANGETEXT"
	Public ITEMNAME As String = "ITEMNAME"
	Public ITEMTYPENAME As String = "ITEMTYPENAME"
	Public TAXRETURNID As String = "TAXRETURNID"
End Module
End Namespace
