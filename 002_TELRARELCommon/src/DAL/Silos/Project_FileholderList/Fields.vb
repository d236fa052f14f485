Namespace DAL.Silos.Project_FileholderList
''' <summary>
''' Column names of usp_GetProject_FileholderList rows. The silo's other copy of this module stands
''' in Project_FileholderList.2.vb, which is left out of the build because its CacheItem duplicates
''' the one in Project_FileholderList.vb.
''' </summary>
Public Module Fields
    Public ASSIGNEDTOUID As String = "ASSIGNEDTOUID"
    Public ASSIGNEDTOWORKFLOWSTATUSNAME As String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
    Public CHILDPROJECTCOUNT As String = "CHILDPROJECTCOUNT"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTREF As String = "CLIENTREF"
    Public COMPOSITEDUEDATE As String = "COMPOSITEDUEDATE"
    Public FILTERWORKFLOWSTATUSID As String = "FILTERWORKFLOWSTATUSID"
    Public FORMQTY As String = "FORMQTY"
    Public HASLEGACYPROJECT As String = "HASLEGACYPROJECT"
    Public ISURGENT As String = "ISURGENT"
    Public LEGACYPROJECTID As String = "LEGACYPROJECTID"
    Public OFFICENAME As String = "OFFICENAME"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    Public PROJECTID As String = "PROJECTID"
    Public PROJECTSTATUSID As String = "PROJECTSTATUSID"
    Public PROJECTSTATUSNAME As String = "PROJECTSTATUSNAME"
    Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
    Public PROJECTTYPEID As String = "PROJECTTYPEID"
    Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
    Public TAXYEARTEXT As String = "TAXYEARTEXT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public PROJECTNAME As String = "PROJECTNAME"
    Public TEAMROLEDAYS As String = "TEAMROLEDAYS"
End Module
End Namespace
