Namespace DAL.Silos.FileRef_FileStorageList
''' <summary>
''' Column names read from usp_GetFileRef_FileStorageList rows.
''' </summary>
Public Module Fields
    Public FILEREF_FILESTORAGELISTID As String = "FILEREF_FILESTORAGELISTID"
    Public FILEREF_FILESTORAGELISTNAME As String = "FILEREF_FILESTORAGELISTNAME"
End Module
End Namespace
