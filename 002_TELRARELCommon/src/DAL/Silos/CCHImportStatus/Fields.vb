Namespace DAL.Silos.CCHImportStatus
''' <summary>
''' Column names read from usp_GetCCHImportStatus rows.
''' </summary>
Public Module Fields
    Public CCHIMPORTSTATUSID As String = "CCHIMPORTSTATUSID"
    Public CCHIMPORTSTATUSNAME As String = "CCHIMPORTSTATUSNAME"
End Module
End Namespace
