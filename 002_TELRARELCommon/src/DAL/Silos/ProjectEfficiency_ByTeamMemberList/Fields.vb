' Holds the procedure's result column names as string fields; CacheItem.ApplyLinq uses them to
' read cells through row.Field.
Namespace DAL.Silos.ProjectEfficiency_ByTeamMemberList
''' <summary>
''' ProjectEfficiency_ByTeamMemberList: Fields for GetProjectEfficiency_ByTeamMemberList Stored Procedure.
''' </summary>
''' <remarks>
''' Summary	:- define fields to access the results of run this GetProjectEfficiency_ByTeamMemberList Stored Procedure DataReader.
''' Comments:-
''' </remarks>
Public Module Fields

    Public AVERAGEPEERGROUPEFFICIENCYHOURS As String = "AVERAGEPEERGROUPEFFICIENCYHOURS"
    Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
    ''' <summary>
    ''' Read by ApplyLinq for the JobTitleGroupID filter; the value must match the column name in
    ''' the procedure's result set.
    ''' </summary>
    Public JOBTITLEGROUPID As String = "JOBTITLEGROUPID"
    Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
    Public JOBTITLENAME As String = "JOBTITLENAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public OFFICEID As String = "OFFICEID"
    Public OFFICEID_SERVICELINEID As String = "OFFICEID_SERVICELINEID"
    ''' <summary>
    ''' Read by ApplyLinq for the ParentUserGroupID filter.
    ''' </summary>
    Public PARENTUSERGROUPID As String = "PARENTUSERGROUPID"
    ''' <summary>
    ''' Read by ApplyLinq for the TeamMemberUID filter.
    ''' </summary>
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
    Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
    Public TOTALEFFICIENCYHOURS As String = "TOTALEFFICIENCYHOURS"
    Public TOTALTIMESHEETHOURS As String = "TOTALTIMESHEETHOURS"
    Public USERGROUPNAME As String = "USERGROUPNAME"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public TOTALPENDINGEFFICIENCYHOURS As String = "TOTALPENDINGEFFICIENCYHOURS"
    Public ISCOMPLETE As String = "ISCOMPLETE"
    Public TARGETEFFICIENCYHOURS As String = "TARGETEFFICIENCYHOURS"
    ''' <summary>
    ''' Read by ApplyLinq as a non-nullable Boolean. When the IsTeamMemberActive filter is on, a
    ''' null cell here makes row.Field throw, and ApplyLinq wraps that exception.
    ''' </summary>
    Public ISTEAMMEMBERACTIVE As String = "ISTEAMMEMBERACTIVE"
    Public TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS As String = "TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS"
    Public TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS As String = "TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS"
    Public TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS As String = "TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS"
End Module
End Namespace
