Namespace DAL.Silos.DayOfWeek
''' <summary>
''' Column names read from usp_System_GetDayOfWeek rows.
''' </summary>
Public Module Fields
    Public DAYOFWEEKID As String = "DAYOFWEEKID"
    Public DAYOFWEEKNAME As String = "DAYOFWEEKNAME"
End Module
End Namespace
