Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList

    ''' <summary>
    ''' Column names in the procedure's result. Rows are read by these names, so they must match its
    ''' columns.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Each field holds a string equal to its own name, so renaming the field alone still reads
        ''' the old column; the string value is what has to change to follow a renamed result
        ''' column.
        ''' </summary>
        Public INHOUSEATRISKCOUNT As String = "INHOUSEATRISKCOUNT"
        Public INHOUSEEXCEEDEDCOUNT As String = "INHOUSEEXCEEDEDCOUNT"
        Public INHOUSEWITHINCOUNT As String = "INHOUSEWITHINCOUNT"
        Public ROLEEXCEEDEDCOUNT As String = "ROLEEXCEEDEDCOUNT"
        Public ROLEWITHINCOUNT As String = "ROLEWITHINCOUNT"
        Public TEAMROLEID As String = "TEAMROLEID"
        Public TEAMROLENAME As String = "TEAMROLENAME"
        Public TEAMROLECOUNT As String = "TEAMROLECOUNT"
        Public NOTYETINHOUSECOUNT As String = "NOTYETINHOUSECOUNT"
        ''' <summary>
        ''' HASNOPARENTPROJECT is also declared in the Project_PipelinePerformanceList module, but
        ''' the two are separate fields, so editing one leaves the other's column name as it was.
        ''' </summary>
        Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
        Public EFFICIENCYHOURS As String = "EFFICIENCYHOURS"
        Public EFFICIENCYHOURSPERCENT As String = "EFFICIENCYHOURSPERCENT"
    End Module

End Namespace
