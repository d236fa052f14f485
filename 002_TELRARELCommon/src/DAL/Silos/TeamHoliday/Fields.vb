' Exposes team holiday field names as public string values, each equal to its member name.
Namespace DAL.Silos.TeamHoliday
    Public Module Fields
        Public HOLIDAYDATE As String = "HOLIDAYDATE"
        Public HOLIDAYNAME As String = "HOLIDAYNAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public TEAMHOLIDAYID As String = "TEAMHOLIDAYID"
    End Module
End Namespace
