Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The FBAR section asks no question of its own: the foreign accounts its editor adds (TaxFBAR)
''' are its answers, so the Sections grid shows it complete once the tax return has one.
''' </summary>
Public Class WalkSectionStateTests

    ''' <summary>
    ''' Creates the shared RENNONOR.DataLayer on first use and opens it; every later call reuses
    ''' that connection.
    ''' </summary>
    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    ''' <summary>
    ''' Returns the status name of the FBAR row in the return's Sections grid list.
    ''' </summary>
    Private Shared Function FBARState(taxReturnID As Integer) As String
        Dim list = DataLayer().TaxReturn_WinScreenList.Get(taxReturnID, Nothing)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        ' Single throws if zero rows, or more than one row, have ISFBAR set, and that failure
        ' fails the calling test.
        Return list.Data.AsEnumerable().Single(Function(r) r.Field(Of Boolean)(Silos.TaxReturn_WinScreenList.Fields.ISFBAR)).Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONSTATUSNAME)
    End Function

    <Fact>
    Public Sub FBAR_AccountAdded_SectionIsComplete()
        ' The random six-digit suffix keeps each run's client code apart from earlier runs.
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, "FB" & New Random().Next(100000, 999999), Nothing, "Fay", True, "Bar", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        ' Starts the client's tax return for 2024; its id is the one FBARState and TaxFBAR.Save
        ' use.
        Dim start = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, 2, 1)
        Assert.True(start.Success, start.ExtendedErrorMessage)
        Dim taxReturnID = CInt(start.ReturnValue)
        ' Before any account exists, the section counts as "Not Started".
        Assert.Equal("Not Started", FBARState(taxReturnID))

        ' Saves one foreign account with values of 40000 and 35000, leaving most other arguments
        ' Nothing.
        Dim account = DataLayer().TaxFBAR.Save(Nothing, taxReturnID, 1, "HSBC", 1, "ACC1", Nothing, 2, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 40000D, 35000D, 2, Nothing, 2, Nothing, 2, Nothing)
        Assert.True(account.Success, account.ExtendedErrorMessage)
        ' That single account is enough to move the section to "Complete".
        Assert.Equal("Complete", FBARState(taxReturnID))
    End Sub

End Class
