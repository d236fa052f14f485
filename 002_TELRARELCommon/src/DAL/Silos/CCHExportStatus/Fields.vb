Namespace DAL.Silos.CCHExportStatus
''' <summary>
''' Column names read from usp_GetCCHExportStatus rows.
''' </summary>
Public Module Fields
    Public CCHEXPORTSTATUSID As String = "CCHEXPORTSTATUSID"
    Public CCHEXPORTSTATUSNAME As String = "CCHEXPORTSTATUSNAME"
End Module
End Namespace
