' Names the columns of the ProjectEfficiency list result, and code looks up DataRow values by
' these strings. Each value is spelled the same as its field name.
Namespace DAL.Silos.ProjectEfficiency_List

    ''' <summary>
    ''' These are public fields, not constants, so assigning one at run time changes which column
    ''' every later lookup reads, including the ApplyLinq filter in CacheItem.
    ''' </summary>
    Public Module Fields
        Public COMPLETEDDATE              As String = "COMPLETEDDATE"
        Public COMPOSITEEFFICIENCYHOURS   As String = "COMPOSITEEFFICIENCYHOURS"
        Public EFFICIENCYHOURS            As String = "EFFICIENCYHOURS"
        Public FORMQTY                    As String = "FORMQTY"
        ''' <summary>
        ''' ApplyLinq reads this and the other flag columns as Boolean and the ID columns as
        ''' nullable Integer, so those column types in the data must match.
        ''' </summary>
        Public ISNOTCOMPLETE              As String = "ISNOTCOMPLETE"
        Public OVERRIDEEFFICIENCYHOURS    As String = "OVERRIDEEFFICIENCYHOURS"
        Public PROJECTID                  As String = "PROJECTID"
        Public TAXYEARCOUNT               As String = "TAXYEARCOUNT"
        Public TEAMMEMBERUID              As String = "TEAMMEMBERUID"        
        Public TEAMROLEID                 As String = "TEAMROLEID"        
		'--------lookup queries--------
		Public CLIENTID AS String = "CLIENTID"
		Public PROJECTEFFICIENCYID AS String = "PROJECTEFFICIENCYID"
		Public CLIENTNAME AS String = "CLIENTNAME"
		Public JOBTITLEGROUPNAME AS String = "JOBTITLEGROUPNAME"
		Public JOBTITLENAME AS String = "JOBTITLENAME"
		Public OFFICEID_SERVICELINENAME AS String = "OFFICEID_SERVICELINENAME"
		Public OFFICENAME AS String = "OFFICENAME"
		Public PROJECTCOMPLEXITYNAME AS String = "PROJECTCOMPLEXITYNAME"
		Public PROJECTFULLNAME AS String = "PROJECTFULLNAME"
		Public TEAMMEMBERUSERDISPLAYNAME AS String = "TEAMMEMBERUSERDISPLAYNAME"
		Public TEAMROLENAME AS String = "TEAMROLENAME"
		Public USERGROUPNAME AS String = "USERGROUPNAME"
		Public WORKFLOWTYPENAME AS String = "WORKFLOWTYPENAME"
		Public COMPLETEDEFFICIENCYHOURS AS String = "COMPLETEDEFFICIENCYHOURS"
		Public LOCATIONID AS String = "LOCATIONID"
		Public LOCATIONNAME AS String = "LOCATIONNAME"
		Public OFFICEID AS String = "OFFICEID"
		Public OFFICEID_SERVICELINEID AS String = "OFFICEID_SERVICELINEID"
		Public ISCOMPLETE AS String = "ISCOMPLETE"
		Public ASSIGNEDTOWORKFLOWSTATUSNAME AS String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
		Public SHORTNOTES AS String = "SHORTNOTES"
		Public NOTES AS String = "NOTES"
		Public ISTEAMMEMBERACTIVE AS String = "ISTEAMMEMBERACTIVE"
		Public PENDINGNOTWORKABLEEFFICIENCYHOURS AS String = "PENDINGNOTWORKABLEEFFICIENCYHOURS"
		Public PENDINGWORKABLENONURGENTEFFICIENCYHOURS AS String = "PENDINGWORKABLENONURGENTEFFICIENCYHOURS"
		Public PENDINGWORKABLEURGENTEFFICIENCYHOURS AS String = "PENDINGWORKABLEURGENTEFFICIENCYHOURS"
    End Module

End Namespace
