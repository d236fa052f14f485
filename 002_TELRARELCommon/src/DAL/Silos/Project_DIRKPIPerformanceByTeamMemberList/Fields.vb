' Column name strings for this report's result table, so code can read DataRow columns by a shared
' name instead of a typed literal; ApplyLinq reads its nine filter columns through them.
Namespace DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList
''' <summary>
''' These are public fields, not constants, so any code can reassign them, and every lookup made
''' through them afterwards would use the new text.
''' </summary>
Public Module Fields
    Public COMPLETEDDATE As String = "COMPLETEDDATE"
    Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
    Public PROJECTID As String = "PROJECTID"
    Public ROLEKPIDAYS As String = "ROLEKPIDAYS"
    Public TEAMMEMBERUSERDIPLAYNAME As String = "TEAMMEMBERUSERDIPLAYNAME"
    Public TEAMROLEDAYS As String = "TEAMROLEDAYS"
    Public TEAMROLENAME As String = "TEAMROLENAME"
    ''' <summary>
    ''' TEAMROLEID and HASNOPARENTPROJECT, along with OFFICEID, WORKFLOWTYPEID, JOBTITLEGROUPID,
    ''' ROLEKPIREPORTSTATUSID, TEAMMEMBERUID, PARENTUSERGROUPID and ISTEAMMEMBERACTIVE, are the
    ''' columns CacheItem.ApplyLinq filters on.
    ''' </summary>
    Public TEAMROLEID As String = "TEAMROLEID"
    Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
    Public OFFICEID As String = "OFFICEID"
    Public OFFICENAME As String = "OFFICENAME"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public JOBTITLENAME As String = "JOBTITLENAME"
    Public HASPARENTPROJECT As String = "HASPARENTPROJECT"
    Public JOBTITLEGROUPID As String = "JOBTITLEGROUPID"
    Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    Public ROLEKPIREPORTSTATUSID As String = "ROLEKPIREPORTSTATUSID"
    Public ROLEKPIREPORTSTATUSNAME As String = "ROLEKPIREPORTSTATUSNAME"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
    Public USERGROUPNAME As String = "USERGROUPNAME"
    Public PARENTUSERGROUPID As String = "PARENTUSERGROUPID"
    Public OFFICEID_SERVICELINENAME As String = "OFFICEID_SERVICELINENAME"
    Public ISTEAMMEMBERACTIVE As String = "ISTEAMMEMBERACTIVE"
End Module
End Namespace
