' Holds the TeamHoliday_List column names as public String fields, so callers index DataRow fields
' through one shared spelling instead of literals.
Namespace DAL.Silos.TeamHoliday_List
Public Module Fields

    Public HOLIDAYDATE As String = "HOLIDAYDATE"
    Public HOLIDAYNAME As String = "HOLIDAYNAME"
    Public HOLIDAYYEAR As String = "HOLIDAYYEAR"
    Public ISBLACKOUT As String = "ISBLACKOUT"
    Public LOCATIONID As String = "LOCATIONID"
    Public TEAMHOLIDAYID As String = "TEAMHOLIDAYID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public HOLIDAYFULLNAME As String = "HOLIDAYFULLNAME"

End Module
End Namespace
