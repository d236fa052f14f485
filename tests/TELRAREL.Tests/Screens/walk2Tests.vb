Imports Xunit

''' <summary>
''' Reporting > DIR By Team Member, on the report data of ReportProcedureTests: the summary counts
''' only the projects completed in the screen's date range, as its breakdown does.
''' </summary>
Public Class Walk2Tests

    <Fact>
    Public Sub DaysInRoleByTeamMemberSummary_CountsOnlyProjectsCompletedInTheRange()
        ' Of Pat's two projects (12 days preparing of 10 each), only 9701 is completed in January.
        Dim item = ReportProcedureTests.DataLayer().Project_DIRKPIPerformanceByTeamMemberSummaryList.Get(#1/1/2026#, #1/31/2026#, 9701, TeamMemberUID:=9701)
        Assert.True(item.Success, item.ExtendedErrorMessage)
        Dim row = item.MasterData.AsEnumerable.Single()
        Assert.Equal(1, row.Field(Of Integer?)("EXCEEDEDKPIBYSMALLMARGINCOUNT"))
    End Sub

End Class
