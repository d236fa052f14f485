Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The data layer's own code against the loaded database: the connect (server edition, DBProcData,
''' Config), a lookup seeded from Enums, a Save that passes the role and row security procedures and
''' hands back its new key, row security between users, a job definition's seeded job reaching its
''' class through JobManager, and a procedure the database lacks.
''' </summary>
Public Class DataLayerTests

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub OpenConn_ReadsTheConfigRow()
        Assert.False(DataLayer().IsLiveDatabase)
        Assert.False(DataLayer().IsAzure)
        Assert.Equal(8, DataLayer().Config.Get(Nothing).GetSingleValue(Of Integer?)("PASSWORDMINLENGTH"))
    End Sub

    <Fact>
    Public Sub Lookup_HoldsTheEnumsValues()
        Dim states = DataLayer().USState.Get(5, False, 1)
        Assert.True(states.Success, states.ExtendedErrorMessage)
        Assert.Equal("CA", states.GetSingleValue(Of String)(Silos.USState.Fields.USSTATECODE))
    End Sub

    <Fact>
    Public Sub Save_PassesSecurityAndHandsBackTheNewKey()
        Dim result = DataLayer().Address.Save(Nothing, "Springfield", Nothing, 5, "90001", 2, 2, Nothing, "1 Main Street")
        Assert.True(result.Success, result.ExtendedErrorMessage)
        Dim id = result.ReturnValue
        Assert.Equal("Springfield", DataLayer().Address.Get(id, 2).GetSingleValue(Of String)(Silos.Address.Fields.TOWN))
    End Sub

    <Fact>
    Public Sub RowSecurity_PlainUserReachesOnlyTheirClients()
        Dim others = DataLayer().Client.Save(1, Nothing, Nothing, "RS1", Nothing, "Ann", True, "Other", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Dim own = DataLayer().Client.Save(2, Nothing, Nothing, "RS2", Nothing, "Bob", True, "Own", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(others.Success, others.ExtendedErrorMessage)
        Assert.True(DataLayer().RowSecurity.Get(CInt(others.ReturnValue), 2, True).IsEmpty)
        Assert.False(DataLayer().RowSecurity.Get(CInt(own.ReturnValue), 2, True).IsEmpty)
        Assert.False(DataLayer().RowSecurity.Get(CInt(others.ReturnValue), 1, True).IsEmpty)
    End Sub

    <Fact>
    Public Sub JobDefinition_RunsThisDatabasesJobThroughTheDispatcher()
        DataLayer()
        Dim result = TELRAREL.Common.Jobs.JobManager.Execute(jobDefID:=Constants.Enums.DBScheduleJobDef.ExecProcTimesheetKPIRefresh)
        Assert.True(Constants.Enums.EventStatus.Completed = result.Result, result.JobErrorMessage)
    End Sub

    <Fact>
    Public Sub MissingProcedure_IsReportedAsSuch()
        Assert.True(DataLayer().ErrorLog_Retry.Execute().IsProcedureNotFound)
    End Sub
End Class
