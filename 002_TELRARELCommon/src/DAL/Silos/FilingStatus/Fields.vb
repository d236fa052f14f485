' Column names of the filing status result set; ApplyLinq filters on FILINGSTATUSID.
Namespace DAL.Silos.FilingStatus
Public Module Fields
    Public FILINGSTATUSID As String = "FILINGSTATUSID"
    Public FILINGSTATUSNAME As String = "FILINGSTATUSNAME"
    Public ISMARRIEDFILINGJOINTLY As String = "ISMARRIEDFILINGJOINTLY"
End Module
End Namespace
