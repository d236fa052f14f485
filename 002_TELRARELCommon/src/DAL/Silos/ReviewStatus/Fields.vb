' Column names for ReviewStatus result rows; CacheItem.ApplyLinq reads the ISPASS column by name.
Namespace DAL.Silos.ReviewStatus
Public Module Fields
    Public REVIEWSTATUSID As String = "REVIEWSTATUSID"
    Public REVIEWSTATUSNAME As String = "REVIEWSTATUSNAME"
    Public ISPASS As String = "ISPASS"

End Module
End Namespace
