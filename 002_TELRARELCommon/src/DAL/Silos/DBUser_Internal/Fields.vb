' Column-name constants for the rows returned by usp_GetDBUser_Internal. Each value is the same
' upper-case text as its name, so callers can read DataRow columns without repeating string
' literals. As members of a public module, they are used without qualification anywhere this
' namespace is imported.
Namespace DAL.Silos.DBUser_Internal
Public Module Fields

#Region "Fields"
  Public CCHREPORTNAME As String = "CCHREPORTNAME"
  Public COACHUID As String = "COACHUID"
  Public DBUSERID As String = "DBUSERID"
  Public DISPLAYNAME As String = "DISPLAYNAME"
  Public EMAILADDRESS As String = "EMAILADDRESS"
  Public ISACTIVE As String = "ISACTIVE"
  Public JOBTITLEID As String = "JOBTITLEID"
  Public LEAVEAPPROVERUID As String = "LEAVEAPPROVERUID"
  Public LOCATIONID As String = "LOCATIONID"
  Public PHONENO As String = "PHONENO"
  Public USERGROUPID As String = "USERGROUPID"
  Public USERINITIALS As String = "USERINITIALS"
  Public USERNAME As String = "USERNAME"
  Public USERROLEID As String = "USERROLEID"
  Public WORKINGHOURS As String = "WORKINGHOURS"
  Public WORKPATTERNID As String = "WORKPATTERNID"
  ''' <summary>
  ''' Columns from here down follow the core user fields. Their names are used by callers exactly as
  ''' written.
  ''' </summary>
  Public ASSIGNEDPROJECTCOUNT As String = "ASSIGNEDPROJECTCOUNT"
  Public ISWORKINGTODAYORTOMORROW As String = "ISWORKINGTODAYORTOMORROW"
  Public NEXTWORKINGDATE As String = "NEXTWORKINGDATE"
  Public ENDDATE As String = "ENDDATE"
  Public STARTDATE As String = "STARTDATE"
  Public ALTERNATIVELEAVEAPPROVERUID As String = "ALTERNATIVELEAVEAPPROVERUID"
  Public ISLEAVEAPPROVER As String = "ISLEAVEAPPROVER"
  Public HASTWOFACTOR As String = "HASTWOFACTOR"
  Public USERTEAMROLECOUNT As String = "USERTEAMROLECOUNT"
  Public CAFNO As String = "CAFNO"
  Public CPANO As String = "CPANO"
  Public PTINNO As String = "PTINNO"
#End Region

End Module
End Namespace
