' Column names for ReviewStatus_FFEligibility result rows, held as public module strings.
Namespace DAL.Silos.ReviewStatus_FFEligibility
Public Module Fields
    Public REVIEWSTATUSID As String = "REVIEWSTATUSID"
    Public REVIEWSTATUSNAME As String = "REVIEWSTATUSNAME"

End Module
End Namespace
