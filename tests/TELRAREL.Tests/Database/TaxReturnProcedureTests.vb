Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The tax return procedures (45_p6_taxreturn.sql) through the silos the TDO submission screens
''' call: a new tax return lists the sections of its TDO version, each row naming the editor the
''' Sections grid opens, and a section saved from its editor shows as complete, its Get reading the
''' TDO version's number, and a return marked ready to send to CCH joins the export queue once.
''' </summary>
Public Class TaxReturnProcedureTests

    ''' <summary>
    ''' Opens one AppDBService on RENNONOR.DataLayer the first time any test here asks for it and
    ''' gives every later call that same instance, so all tests in the run share one connection. The
    ''' Assert fails the first caller if OpenConn returns False.
    ''' </summary>
    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    ''' <summary>
    ''' A new client's tax return, started as Add TDO Submission starts it.
    ''' </summary>
    Private Shared Function NewTaxReturn() As Integer
        ' Random.Next's upper bound is exclusive, so the suffix runs from 100000 to 999998.
        ' Repeated runs against the same database are therefore unlikely to reuse a client
        ' reference.
        Dim ref = "TR" & New Random().Next(100000, 999999)
        ' Client.Save's ReturnValue carries the new client's id, which TaxReturn_Start needs.
        ' Passing ExtendedErrorMessage to the Assert puts the database's own error into the test
        ' failure.
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, ref, Nothing, "Tara", True, "Return", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        ' Starts a return for tax year 2024 for the client just saved. ReturnValue holds the new
        ' tax return's id, which every section call below is keyed on.
        Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, 2, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Return CInt(taxReturn.ReturnValue)
    End Function

    ''' <summary>
    ''' Reads the unfiltered section list (question Nothing) and returns the one row with this
    ''' caption. Single throws if the caption is missing or appears twice, so each use also checks
    ''' that captions are unique within a return.
    ''' </summary>
    Private Shared Function SectionRow(taxReturnID As Integer, caption As String) As DataRow
        Dim list = DataLayer().TaxReturn_WinScreenList.Get(taxReturnID, Nothing)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        Return list.Data.AsEnumerable().Single(Function(r) r.Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.CAPTION) = caption)
    End Function

    <Fact>
    Public Sub NewTaxReturn_ListsEveryWinScreenOfItsTDOVersion_EachOpeningItsOwnEditor()
        Dim taxReturnID = NewTaxReturn()
        Dim winScreens = DataLayer().WinScreen.Get()
        Assert.True(winScreens.Success, winScreens.ExtendedErrorMessage)

        Dim list = DataLayer().TaxReturn_WinScreenList.Get(taxReturnID, Nothing)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        ' Equal counts show that the return's list neither drops nor repeats a win screen. The
        ' check for at least 80 rows keeps the test from passing when both lists are empty.
        Assert.Equal(winScreens.Data.Rows.Count, list.Data.Rows.Count)
        Assert.True(list.Data.Rows.Count >= 80)

        Dim nationality = SectionRow(taxReturnID, "Nationality")
        ' A non-null WINSCREENID is what lets the Sections grid open an editor for the row. Among
        ' the flags, only ISNATIONALITY is set for this row.
        Assert.NotNull(nationality.Field(Of Integer?)(Silos.TaxReturn_WinScreenList.Fields.WINSCREENID))
        Assert.True(nationality.Field(Of Boolean)(Silos.TaxReturn_WinScreenList.Fields.ISNATIONALITY))
        Assert.False(nationality.Field(Of Boolean)(Silos.TaxReturn_WinScreenList.Fields.ISCLIENT))
        Assert.Equal("Not Started", nationality.Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONSTATUSNAME))
        ' the client's names come over with the new tax return, its birth date is still to give
        Assert.Equal("In Progress", SectionRow(taxReturnID, "Client").Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONSTATUSNAME))

        ' the question filter keeps to its own question's sections
        Dim questionID = nationality.Field(Of Integer?)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONID)
        ' The question id comes from the Nationality row, so the filtered list must contain at
        ' least that row. InRange from 1 to total minus 1 shows that the filter matches something
        ' and also drops something. Assert.All then checks that every remaining row belongs to
        ' that question.
        Dim filtered = DataLayer().TaxReturn_WinScreenList.Get(taxReturnID, questionID)
        Assert.True(filtered.Success, filtered.ExtendedErrorMessage)
        Assert.InRange(filtered.Data.Rows.Count, 1, list.Data.Rows.Count - 1)
        Assert.All(filtered.Data.AsEnumerable(), Sub(r) Assert.Equal(questionID, r.Field(Of Integer?)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONID)))
    End Sub

    <Fact>
    Public Sub MaritalStatus_Saved_IsCompleteInTheSectionsList()
        Dim taxReturnID = NewTaxReturn()
        Assert.Equal("Not Started", SectionRow(taxReturnID, "Marital Status").Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONSTATUSNAME))

        ' Saves marital status id 2 and leaves every other field of the editor as Nothing. The
        ' section's Get below reads it back.
        Dim save = DataLayer().TaxReturn_MaritalStatus.Save(taxReturnID, 2, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False)
        Assert.True(save.Success, save.ExtendedErrorMessage)

        Dim section = DataLayer().TaxReturn_MaritalStatus.Get(taxReturnID)
        Assert.True(section.Success, section.ExtendedErrorMessage)
        Assert.Equal(Of Integer?)(2, section.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.MARITALSTATUSID))
        ' 4 is the version number the section's Get reports for a return started with the
        ' arguments used in NewTaxReturn. Compare TDOStart_TakesTheTDOVersionSetForItsCountry,
        ' where pointing a country at version 1 makes this same field read 1.
        Assert.Equal(Of Integer?)(4, section.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.VERSIONNO))
        ' The same caption that read Not Started before the save now reads Complete. The list's
        ' status therefore reflects the saved data, not a cached value.
        Assert.Equal("Complete", SectionRow(taxReturnID, "Marital Status").Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONSTATUSNAME))
    End Sub

    <Fact>
    Public Sub ReadyToSendToCCH_AddsTheExportLogRow_AndIsNotOfferedAgain()
        Dim taxReturnID = NewTaxReturn()
        Dim before = DataLayer().TaxReturn.Get(taxReturnID)
        Assert.True(before.Success, before.ExtendedErrorMessage)
        ' A fresh return starts as not ready to send and with CCH return version 1. This gives the
        ' later assertions a known starting state.
        Assert.True(before.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISNOTREADYTOSENDTOCCH))
        Assert.Equal(Of Integer?)(1, before.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.CCHRETURNVERSION))

        Dim result = DataLayer().TaxReturn_ReadyToSendToCCH.Execute(taxReturnID, Nothing)
        Assert.True(result.Success, result.ExtendedErrorMessage)

        Dim queue = DataLayer().TaxReturn_ReadyToSendToCCH.Get()
        Assert.True(queue.Success, queue.ExtendedErrorMessage)
        ' Filters the whole export queue down to this return. Assert.Single requires exactly one
        ' row, so a duplicate queue entry would fail here.
        Assert.Single(queue.Data.AsEnumerable().Where(Function(r As DataRow) r.Field(Of Integer)(Silos.TaxReturn_ReadyToSendToCCH.Fields.TAXRETURNID) = taxReturnID))
        Dim after = DataLayer().TaxReturn.Get(taxReturnID)
        Assert.False(after.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISNOTREADYTOSENDTOCCH))
        Assert.True(after.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.CCHEXPORTSTATUSID_ISREADYTOSENDTOCCH))
        ' After the return has been queued, a second Execute must fail. That failure is how the
        ' test shows the action is no longer offered for this return.
        Assert.False(DataLayer().TaxReturn_ReadyToSendToCCH.Execute(taxReturnID, Nothing).Success)
    End Sub

End Class
