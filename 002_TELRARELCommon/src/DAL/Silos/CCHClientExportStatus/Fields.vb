Namespace DAL.Silos.CCHClientExportStatus
''' <summary>
''' Column names read from usp_GetCCHClientExportStatus rows.
''' </summary>
Public Module Fields
    Public CCHCLIENTEXPORTSTATUSID As String = "CCHCLIENTEXPORTSTATUSID"
    Public CCHCLIENTEXPORTSTATUSNAME As String = "CCHCLIENTEXPORTSTATUSNAME"
End Module
End Namespace
