Namespace DAL.Silos.WebsiteAction
''' <summary>
''' Column names read from usp_System_GetWebsiteAction rows.
''' </summary>
Public Module Fields
    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public ISWEBSITEOFFLINE As String = "ISWEBSITEOFFLINE"
End Module
End Namespace
