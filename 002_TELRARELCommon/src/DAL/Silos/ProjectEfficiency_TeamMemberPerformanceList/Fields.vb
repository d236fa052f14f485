' Names the result columns of the team-member performance query as module-level strings, each
' equal to its own identifier. Code can then read a DataRow column without spelling the name
' inline. They are public fields rather than constants, so they hold these values only as long as
' nothing reassigns them.
Namespace DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList
    Public Module Fields
        Public ASSIGNEDTOWORKFLOWSTATUSNAME As String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
        ''' <summary>
        ''' CLIENTID, PROJECTID and TEAMROLEID are the columns CacheItem.ApplyLinq compares against
        ''' the caller's client, project and team role values.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public COMPLETEDDATE As String = "COMPLETEDDATE"
        Public COMPLETEDEFFICIENCYHOURS As String = "COMPLETEDEFFICIENCYHOURS"
        Public COMPOSITEEFFICIENCYHOURS As String = "COMPOSITEEFFICIENCYHOURS"
        Public EFFICIENCYHOURS As String = "EFFICIENCYHOURS"
        Public FORMQTY As String = "FORMQTY"
        Public OFFICEID_SERVICELINENAME As String = "OFFICEID_SERVICELINENAME"
        Public OFFICENAME As String = "OFFICENAME"
        Public OVERRIDEEFFICIENCYHOURS As String = "OVERRIDEEFFICIENCYHOURS"
        Public PENDINGNOTWORKABLEEFFICIENCYHOURS As String = "PENDINGNOTWORKABLEEFFICIENCYHOURS"
        Public PENDINGWORKABLENONURGENTEFFICIENCYHOURS As String = "PENDINGWORKABLENONURGENTEFFICIENCYHOURS"
        Public PENDINGWORKABLEURGENTEFFICIENCYHOURS As String = "PENDINGWORKABLEURGENTEFFICIENCYHOURS"
        Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
        Public PROJECTEFFICIENCYID As String = "PROJECTEFFICIENCYID"
        Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
        Public PROJECTID As String = "PROJECTID"
        Public TAXYEARCOUNT As String = "TAXYEARCOUNT"
        Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
        Public TEAMROLEID As String = "TEAMROLEID"
        Public TEAMROLENAME As String = "TEAMROLENAME"
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    End Module
End Namespace
