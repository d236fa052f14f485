Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' A first-commit silo that finalises its item with the startTicks:= spelling (a Long of ticks),
''' read through RENNONOR.DataLayer against the loaded database.
''' </summary>
Public Class PipelinePerformanceSiloTests

    <Fact>
    Public Sub Project_PipelinePerformanceSummaryList_Get_Succeeds()
        ' Whichever test runs first opens the shared data layer; the other test reuses it.
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New TELRAREL.Common.DAL.AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        ' The summary list is fetched for today's date, and the test only checks that the call
        ' succeeds.
        Dim item = RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.Get(False, Date.Today)
        Assert.True(item.Success, item.ExtendedErrorMessage)
    End Sub

    <Fact>
    Public Sub Project_PipelinePerformanceByTeamRoleList_BuiltFromADBConnection_Gets()
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New TELRAREL.Common.DAL.AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        ' The new DBConnection copies only the credentials of the service that is already open.
        Dim connection As New TELRAREL.Common.DAL.DBConnection With {.AppDbCredentials = RENNONOR.DataLayer.DBConnection.AppDbCredentials}
        ' The team-role silo's API is built directly on that connection instead of going through
        ' RENNONOR.DataLayer.
        Dim item = New TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceByTeamRoleList.API(connection).Get(False, Date.Today)
        Assert.True(item.Success, item.ExtendedErrorMessage)
    End Sub

End Class
