' Names the Affiliation columns that in-memory filtering reads.
Namespace DAL.Silos.Affiliation
Public Module Fields
    Public AFFILIATIONID As String = "AFFILIATIONID"
    Public AFFILIATIONNAME As String = "AFFILIATIONNAME"
    Public ISACTIVE As String = "ISACTIVE"
End Module
End Namespace
