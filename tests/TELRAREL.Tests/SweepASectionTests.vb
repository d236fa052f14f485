Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' Section editors through the silos they call: Last Tax File Year offers the filers of the
''' tax return's workflow (its client's office's, while the return holds none), and Home History's
''' state in the Sections grid follows the tax homes its list holds.
''' </summary>
Public Class SweepASectionTests

    ''' <summary>
    ''' Creates the shared RENNONOR.DataLayer on first use and opens it, failing the test if
    ''' OpenConn returns False.
    ''' </summary>
    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    ''' <summary>
    ''' Each test gets a new client and a tax return for 2024, so its section states start empty.
    ''' </summary>
    Private Shared Function NewTaxReturnID() As Integer
        ' The "SA" prefix plus a random number from 1 to 99999 forms the new client's code.
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, "SA" & New Random().Next(1, 99999), Nothing, "Sam", True, "Sweep", Nothing, 1, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        ' The return's id comes from ReturnValue, which is used as the key by the section calls.
        Return CInt(taxReturn.ReturnValue)
    End Function

    <Fact>
    Public Sub LastTaxFileYear_OffersTheFilersOfTheClientsWorkflow()
        Dim taxReturnID = NewTaxReturnID()
        Dim section = DataLayer().TaxReturn_LastTaxFileYear.Get(taxReturnID)
        Assert.True(section.Success, section.ExtendedErrorMessage)
        ' The workflow type id comes from the section's single row, and NotNull requires one to be
        ' resolved.
        Dim workflowTypeID = section.GetSingleValue(Of Integer?)(Silos.TaxReturn_LastTaxFileYear.Fields.WORKFLOWTYPEID, True)
        Assert.NotNull(workflowTypeID)

        ' Filers are filtered only by that workflow type, with the other arguments left Nothing; a
        ' non-empty result is what the editor offers.
        Dim filers = DataLayer().TaxFileBy.Get(Nothing, workflowTypeID, Nothing)
        Assert.True(filers.Success, filers.ExtendedErrorMessage)
        Assert.NotEqual(0, filers.Data.Rows.Count)
    End Sub

    <Fact>
    Public Sub HomeHistory_IsCompleteOnceATaxHomeIsListed()
        Dim taxReturnID = NewTaxReturnID()
        ' A new return with no tax homes shows this section as "Not Started".
        Assert.Equal("Not Started", HomeHistoryStatus(taxReturnID))

        ' Saving one home, dated 2024-03-01, is the only change before the state is checked again.
        Dim home = DataLayer().TaxHomeHistory.Save(Nothing, taxReturnID, 1, 1, New Date(2024, 3, 1))
        Assert.True(home.Success, home.ExtendedErrorMessage)
        Assert.Equal("Complete", HomeHistoryStatus(taxReturnID))
    End Sub

    ''' <summary>
    ''' Reads the Sections grid list for the return and returns the status name of its Home History
    ''' row.
    ''' </summary>
    Private Shared Function HomeHistoryStatus(taxReturnID As Integer) As String
        Dim sections = DataLayer().TaxReturn_WinScreenList.Get(taxReturnID, Nothing)
        Assert.True(sections.Success, sections.ExtendedErrorMessage)
        ' Single throws unless exactly one row has ISHOMEHISTORY set, and that failure fails the
        ' test.
        Dim row = sections.Data.AsEnumerable().Single(Function(r) r.Field(Of Boolean)(Silos.TaxReturn_WinScreenList.Fields.ISHOMEHISTORY))
        Return row.Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONSTATUSNAME)
    End Function

End Class
