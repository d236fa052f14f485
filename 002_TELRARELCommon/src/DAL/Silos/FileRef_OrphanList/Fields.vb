Namespace DAL.Silos.FileRef_OrphanList
''' <summary>
''' Column names read from usp_GetFileRef_OrphanList rows.
''' </summary>
Public Module Fields
    Public FILEREF_ORPHANLISTID As String = "FILEREF_ORPHANLISTID"
    Public FILEREF_ORPHANLISTNAME As String = "FILEREF_ORPHANLISTNAME"
End Module
End Namespace
