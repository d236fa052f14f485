' Public field-name strings for Client_TeamMemberList, each holding its own member name in upper
' case; they are mutable fields rather than constants.
Namespace DAL.Silos.Client_TeamMemberList
  Public Module Fields
    Public ADMINUSERDISPLAYNAME As String = "ADMINUSERDISPLAYNAME"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public SALESPERSONUSERDISPLAYNAME As String = "SALESPERSONUSERDISPLAYNAME"
    Public TAXCONTACTUSERDISPLAYNAME As String = "TAXCONTACTUSERDISPLAYNAME"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
    Public ISSELECTED As String = "ISSELECTED"
    Public NEWADMINUID As String = "NEWADMINUID"
    Public NEWSALESPERSONUID As String = "NEWSALESPERSONUID"
    Public NEWTAXCONTACTUID As String = "NEWTAXCONTACTUID"
  End Module
End Namespace
