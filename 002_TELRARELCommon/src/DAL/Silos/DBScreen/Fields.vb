Namespace DAL.Silos.DBScreen
''' <summary>
''' Column names read from usp_GetDBScreen rows.
''' </summary>
Public Module Fields
    Public SCREENFULLCAPTION As String = "SCREENFULLCAPTION"
    Public SCREENID As String = "SCREENID"
End Module
End Namespace
