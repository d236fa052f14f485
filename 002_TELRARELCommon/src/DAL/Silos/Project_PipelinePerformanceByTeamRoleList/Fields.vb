' Holds the column names of the rows the cache's stored procedure returns, so callers read
' DataTable columns by a shared name. CacheItem.ApplyLinq reads three of them through row.Field to
' filter cached master data in memory.
Namespace DAL.Silos.Project_PipelinePerformanceByTeamRoleList
    ''' <summary>
    ''' These are public mutable fields rather than constants, so any assignment changes the name
    ''' every later lookup uses.
    ''' </summary>
    Public Module Fields
        Public INHOUSEDAYS As String = "INHOUSEDAYS"
        Public INHOUSEKPIDAYS As String = "INHOUSEKPIDAYS"
        Public INHOUSEKPISTATUSNAME As String = "INHOUSEKPISTATUSNAME"
        Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
        Public PROJECTID As String = "PROJECTID"
        Public ROLEKPIDAYS As String = "ROLEKPIDAYS"
        Public ROLEKPISTATUSNAME As String = "ROLEKPISTATUSNAME"
        Public TEAMROLEDAYS As String = "TEAMROLEDAYS"
        Public TEAMROLENAME As String = "TEAMROLENAME"
        Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
        Public HASPARENTPROJECT As String = "HASPARENTPROJECT"
        Public OFFICENAME As String = "OFFICENAME"
        Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
        Public SERVICELINENAME As String = "SERVICELINENAME"
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
        ''' <summary>
        ''' ApplyLinq filters on these three columns, so each must match a returned column name or
        ''' filtering fails.
        ''' </summary>
        Public INHOUSEKPISTATUSID As String = "INHOUSEKPISTATUSID"
        Public ROLEKPISTATUSID As String = "ROLEKPISTATUSID"
        Public TEAMROLEID As String = "TEAMROLEID"
        Public PROJECTEFFICIENCYHOURS As String = "PROJECTEFFICIENCYHOURS"
        Public EFFICIENCYHOURS As String = "EFFICIENCYHOURS"
        Public FORMQTY As String = "FORMQTY"
        Public TAXYEARCOUNT As String = "TAXYEARCOUNT"
    End Module
End Namespace
