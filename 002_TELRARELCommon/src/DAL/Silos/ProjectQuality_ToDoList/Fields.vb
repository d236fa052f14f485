' Names the quality to-do list columns as public string fields whose values equal their own names;
' being Public fields rather than Const, they can be reassigned at run time.
Namespace DAL.Silos.ProjectQuality_ToDoList
Public Module Fields
    Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
    Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
    Public PROJECTID As String = "PROJECTID"
    Public PROJECTQUALITYID As String = "PROJECTQUALITYID"
    Public QUALITYTEAMMEMBERUID As String = "QUALITYTEAMMEMBERUID"
    Public QUALITYTEAMROLENAME As String = "QUALITYTEAMROLENAME"
    Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
    Public TEAMROLENAME As String = "TEAMROLENAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public PARENTUSERGROUPNAME As String = "PARENTUSERGROUPNAME"
    Public QUALITYUSERTEXT As String = "QUALITYUSERTEXT"
    Public ISNOTREQUIRED As String = "ISNOTREQUIRED"
    Public ISTODO As String = "ISTODO"
End Module
End Namespace
