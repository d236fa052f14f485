Namespace DAL.Silos.EngagementLetter_SimpleList
''' <summary>
''' Column names read from usp_GetEngagementLetter_SimpleList rows.
''' </summary>
Public Module Fields
    Public ENGAGEMENTLETTERID As String = "ENGAGEMENTLETTERID"
    Public ENGAGEMENTLETTERNAME As String = "ENGAGEMENTLETTERNAME"
    Public CLIENTID As String = "CLIENTID"
End Module
End Namespace
