Namespace DAL.Silos.EngagementLetterStatus
''' <summary>
''' Column names read from usp_GetEngagementLetterStatus rows.
''' </summary>
Public Module Fields
    Public ENGAGEMENTLETTERSTATUSID As String = "ENGAGEMENTLETTERSTATUSID"
    Public ENGAGEMENTLETTERSTATUSNAME As String = "ENGAGEMENTLETTERSTATUSNAME"
End Module
End Namespace
