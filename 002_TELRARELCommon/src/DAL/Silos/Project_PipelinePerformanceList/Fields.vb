Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.Project_PipelinePerformanceList

    ''' <summary>
    ''' Column names in the procedure's result. INHOUSEKPISTATUSID is the column ApplyLinq filters
    ''' on.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' As in the team-role summary module, each string equals its field name, and only the
        ''' string decides which column is read.
        ''' </summary>
        Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
        Public PROJECTID As String = "PROJECTID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        ''' <summary>
        ''' HASNOPARENTPROJECT and HASPARENTPROJECT name two separate columns, not one column read
        ''' as a flag and its negation.
        ''' </summary>
        Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
        Public HASPARENTPROJECT As String = "HASPARENTPROJECT"
        Public OFFICENAME As String = "OFFICENAME"
        Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
        Public SERVICELINENAME As String = "SERVICELINENAME"
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
        ''' <summary>
        ''' Changing this string changes both which column rows are read from and which column the
        ''' ApplyLinq filter reads.
        ''' </summary>
        Public INHOUSEKPISTATUSID As String = "INHOUSEKPISTATUSID"
        Public INHOUSEKPISTATUSNAME As String = "INHOUSEKPISTATUSNAME"
        Public TAXYEARCOUNT As String = "TAXYEARCOUNT"
        Public INHOUSEDAYS As String = "INHOUSEDAYS"
        Public INHOUSEKPIDAYS As String = "INHOUSEKPIDAYS"
    End Module

End Namespace
