' Column names for office list rows; SERVICELINEID drives the cache filter.
Namespace DAL.Silos.Office_SimpleList
    Public Module Fields
        Public OFFICEID As String = "OFFICEID"
        Public OFFICENAME As String = "OFFICENAME"
        Public SERVICELINEID As String = "SERVICELINEID"
    End Module
End Namespace
