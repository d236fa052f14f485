' Column names of the JobTitle result set, used as keys when reading rows, such as the ISACTIVE
' filter in CacheItem.
Namespace DAL.Silos.JobTitle

    Public Module Fields
        Public ISACTIVE As String = "ISACTIVE"
        Public JOBTITLEID As String = "JOBTITLEID"
        Public JOBTITLENAME As String = "JOBTITLENAME"
        Public JOBTITLEGROUPID As String = "JOBTITLEGROUPID"
        Public TARGETEFFICIENCYHOURS As String = "TARGETEFFICIENCYHOURS"
    End Module

End Namespace
