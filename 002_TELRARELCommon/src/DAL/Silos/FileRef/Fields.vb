Namespace DAL.Silos.FileRef
''' <summary>
''' Column names read from usp_GetFileRef rows.
''' </summary>
Public Module Fields
    Public FILEEXTENSION As String = "FILEEXTENSION"
    Public FILENAME As String = "FILENAME"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
    ''' <summary>
    ''' ApplyLinq reads this column as Integer? and compares it with the requested FileRefID to
    ''' filter cached rows.
    ''' </summary>
    Public FILEREFID As String = "FILEREFID"
    Public FILESTORAGENAME As String = "FILESTORAGENAME"
    Public FILESUBTYPEADMINNAME As String = "FILESUBTYPEADMINNAME"
End Module
End Namespace
