Namespace DAL.Silos.BusinessActivityArea
''' <summary>
''' Column names read from usp_GetBusinessActivityArea rows.
''' </summary>
Public Module Fields
    Public BUSINESSACTIVITYAREAID As String = "BUSINESSACTIVITYAREAID"
    Public BUSINESSACTIVITYAREANAME As String = "BUSINESSACTIVITYAREANAME"
End Module
End Namespace
