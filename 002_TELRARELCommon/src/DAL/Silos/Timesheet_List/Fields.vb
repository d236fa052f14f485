' Names the columns of the Timesheet_List result set as strings, so every row lookup uses the same
' spelling.
Namespace DAL.Silos.Timesheet_List
Public Module Fields
	''' <summary>
	''' ApplyLinq reads LOCATIONID, TEAMMEMBERUID, COSTCENTREID, PROJECTID, TIMESHEETTYPEID,
	''' OFFICEID, CLIENTID and TIMESHEETSUBTYPEID as nullable Int32. A misspelt value here makes its
	''' row.Field lookup fail at run time.
	''' </summary>
	Public LOCATIONID As String = "LOCATIONID"
	Public LOCATIONNAME As String = "LOCATIONNAME"
	Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
	Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
	Public TIMESHEETDATE As String = "TIMESHEETDATE"
	Public TIMESHEETHOURS As String = "TIMESHEETHOURS"
	Public TIMESHEETID As String = "TIMESHEETID"
	Public TIMESHEETTYPENAME As String = "TIMESHEETTYPENAME"
	Public COSTCENTREID As String = "COSTCENTREID"
	Public PROJECTID As String = "PROJECTID"
	Public TIMESHEETTYPEID As String = "TIMESHEETTYPEID"
	''' <summary>
	''' This column holds the year, which ApplyLinq keeps from the source item and does not filter
	''' on.
	''' </summary>
	Public TIMESHEETYEAR As String = "TIMESHEETYEAR"
	Public TIMESHEETITEMNAME As String = "TIMESHEETITEMNAME"
	Public OFFICEID As String = "OFFICEID"
	Public ISNOTMISSING As String = "ISNOTMISSING"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public CLIENTID As String = "CLIENTID"
	Public CLIENTNAME As String = "CLIENTNAME"
	Public COSTCENTRENAME As String = "COSTCENTRENAME"
	Public OFFICENAME As String = "OFFICENAME"
	Public TIMESHEETSUBTYPEID As String = "TIMESHEETSUBTYPEID"
	Public TIMESHEETSUBTYPENAME As String = "TIMESHEETSUBTYPENAME"
	Public LOCALADDEDTEXT As String = "LOCALADDEDTEXT"
	Public LOCALLASTUPDATEDTEXT As String = "LOCALLASTUPDATEDTEXT"
End Module
End Namespace
