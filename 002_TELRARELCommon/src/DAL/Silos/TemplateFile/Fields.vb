' Column names of the TemplateFile result table, held as module-level strings; TEMPLATEFILEID is
' the column that ApplyLinq filters cached rows by.
Namespace DAL.Silos.TemplateFile
    Public Module Fields
        Public FILENAME As String = "FILENAME"
        Public FILEREFID As String = "FILEREFID"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public TEMPLATEDESC As String = "TEMPLATEDESC"
        Public TEMPLATEFILEID As String = "TEMPLATEFILEID"
        Public TEMPLATENAME As String = "TEMPLATENAME"
        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
    End Module
End Namespace
