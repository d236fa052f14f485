Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The data layer's own code against the loaded database: the connect (server edition, DBProcData,
''' Config), a lookup seeded from Enums, a Save that passes the role and row security procedures and
''' hands back its new key, and a procedure the database lacks.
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
        Dim id = DirectCast(result.ReturnValue, Integer?)
        Assert.Equal("Springfield", DataLayer().Address.Get(id, 2).GetSingleValue(Of String)(Silos.Address.Fields.TOWN))
    End Sub

    <Fact>
    Public Sub MissingProcedure_IsReportedAsSuch()
        Assert.True(DataLayer().ErrorLog_Retry.Execute().IsProcedureNotFound)
    End Sub
End Class
