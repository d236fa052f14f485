Imports Microsoft.Data.SqlClient
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports FragmentFieldDetails = TELRAREL.Main.Screens.DBFragmentField.Details

''' <summary>
''' The TDO set-up screens and the fees on an engagement letter, through the silos their screens
''' call: a TDO started for a country takes the country's TDO version, a web screen keeps its win
''' screen's question set, a new TDO version offers every tax period and income type, a client
''' service fee sits in its letter's year, and the seeded captions, help text and CCH worksheet can
''' be edited.
''' </summary>
Public Class TaxVersionSetupTests

    ''' <summary>
    ''' Uses the same lazy shared connection on RENNONOR.DataLayer as the other database test
    ''' classes.
    ''' </summary>
    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    ''' <summary>
    ''' Returns the new client's id. The caller's prefix plus a random six-digit number keeps
    ''' references from different tests and runs apart.
    ''' </summary>
    Private Shared Function NewClient(prefix As String) As Integer
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, prefix & New Random().Next(100000, 999999), Nothing, "Vera", True, "Setup", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Return CInt(client.ReturnValue)
    End Function

    ''' <summary>Letters come from data (README): one for the client's year, in US$.</summary>
    Private Shared Function NewLetter(clientID As Integer, calendarYear As Integer) As Integer
        ' Writes the engagement letter row straight through SqlClientTests.ConnectionString
        ' instead of through a silo. ExecuteScalar returns the generated engagementletterid from
        ' the RETURNING clause.
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand($"INSERT INTO engagementletter (clientid, calendaryear, officeid, currencyid) VALUES ({clientID}, {calendarYear}, 1, 1) RETURNING engagementletterid", conn)
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    <Fact>
    Public Sub TDOStart_TakesTheTDOVersionSetForItsCountry()
        ' Loads country 3's current row so that the save lambda can write every field back
        ' unchanged except TAXRETURNTYPEID.
        Dim country = DataLayer().Country.Get(3).Data.Rows(0)
        ' A null Boolean? flag is written back as False through GetValueOrDefault. Restoring the
        ' country in the Finally block therefore turns a null flag into False.
        Dim save = Function(taxReturnTypeID As Integer?) DataLayer().Country.Save(3, country.Field(Of String)(Silos.Country.Fields.COUNTRYNAME),
            country.Field(Of String)(Silos.Country.Fields.CCHCLIENTCOUNTRYCODE), country.Field(Of String)(Silos.Country.Fields.CCHTAXCOUNTRYCODE),
            country.Field(Of Boolean?)(Silos.Country.Fields.ISBFRAPPROVED).GetValueOrDefault(), country.Field(Of Boolean?)(Silos.Country.Fields.ISSELFEMPLOYMENTTAXEXEMPT).GetValueOrDefault(),
            country.Field(Of Boolean?)(Silos.Country.Fields.HASTAXCOMPANYSOCIALSECURITYAGREEMENT).GetValueOrDefault(), taxReturnTypeID)
        ' Points country 3 at TDO version 1 before the return is started.
        Assert.True(save(1).Success)
        Try
            ' The 3 passed to TaxReturn_Start here matches the country updated above.
            Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, NewClient("TV"), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, 3, 1)
            Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
            Dim section = DataLayer().TaxReturn_MaritalStatus.Get(CInt(taxReturn.ReturnValue))
            ' VERSIONNO 1 shows that the new return took the version just set on the country.
            Assert.Equal(Of Integer?)(1, section.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.VERSIONNO))
        Finally
            ' Runs even if an assert fails, and puts back the country's original TAXRETURNTYPEID
            ' so the shared database keeps its previous setting. The save result is not checked.
            save(country.Field(Of Integer?)(Silos.Country.Fields.TAXRETURNTYPEID))
        End Try
    End Sub

    <Fact>
    Public Sub WebScreen_AddedUnderAWinScreen_StaysInItsQuestionSet()
        ' Date.Now.Ticks makes the screen name unique on each run. The win screen passed here is
        ' the one named in the comment below.
        Dim saved = DataLayer().QuestionScreen.Save(False, Nothing, "SetupWeb" & Date.Now.Ticks, 1, 38, "US Dividends", False)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Try
            ' US Dividend's win screen sits in Investments and Property (question set 4)
            Dim list = DataLayer().QuestionScreen.Get(Nothing, 4)
            ' Looks up the new screen's id in the list filtered to question set 4.
            Assert.Contains(list.Data.AsEnumerable(), Function(r) r.Field(Of Integer?)(Silos.QuestionScreen.Fields.QUESTIONSCREENID) = CInt(saved.ReturnValue))
        Finally
            ' Deletes the screen whether or not the Contains check passed.
            DataLayer().QuestionScreen.Delete(CInt(saved.ReturnValue))
        End Try
    End Sub

    <Fact>
    Public Sub TDOVersion_Added_OffersEveryTaxPeriodAndIncomeType()
        ' Date.Now.Ticks makes the version name unique on each run. ReturnValue holds the new
        ' version's id.
        Dim saved = DataLayer().TaxReturnType.Save(Nothing, "Setup V" & Date.Now.Ticks)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Try
            Dim id = CInt(saved.ReturnValue)
            ' Version 4 serves as the reference. The new version must offer as many tax periods
            ' and income types as version 4 does.
            Assert.Equal(DataLayer().TaxReturnTypeTaxPeriod.Get(True, 4).Data.Rows.Count, DataLayer().TaxReturnTypeTaxPeriod.Get(True, id).Data.Rows.Count)
            Assert.Equal(DataLayer().TaxReturnTypeIncomeType.Get(True, 4).Data.Rows.Count, DataLayer().TaxReturnTypeIncomeType.Get(True, id).Data.Rows.Count)
            ' This guards against both tax period counts being zero, where the equality above
            ' would pass without showing anything.
            Assert.NotEqual(0, DataLayer().TaxReturnTypeTaxPeriod.Get(True, id).Data.Rows.Count)
        Finally
            ' Removes the new TDO version whether the assertions passed or failed.
            DataLayer().TaxReturnType.Delete(CInt(saved.ReturnValue))
        End Try
    End Sub

    <Fact>
    Public Sub ClientServiceFee_AddedOnALetter_ListsInItsYear_AndANewLetterCurrencyRemovesItsPrice()
        Dim clientID = NewClient("FE")
        ' The letter is for calendar year 2030. The list call below filters on 2030 and this
        ' client, and must find exactly this fee.
        Dim letterID = NewLetter(clientID, 2030)
        Dim fee = DataLayer().ClientPrice.Save(Nothing, letterID, 1, 2, 2029, Nothing, 1, 1200D, Nothing)
        Assert.True(fee.Success, fee.ExtendedErrorMessage)

        ' the Client Service Fees list, filtered by the engagement year and client
        Dim list = DataLayer().ClientPrice_List.Get(2030, clientID, False)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        Assert.Equal(1, list.Data.Rows.Count)
        ' The price read back is the 1200 that was saved.
        Assert.Equal(1200D, list.Data.Rows(0).Field(Of Decimal)(Silos.ClientPrice_List.Fields.CLIENTPRICE))

        ' the letter editor warns that a new currency removes its fees' prices
        Assert.True(DataLayer().EngagementLetter.Save(2, letterID).Success)
        ' The letter has just been re-saved with currency 2. The fee's price now reads null, and
        ' its currency id has followed to 2.
        Dim saved = DataLayer().ClientPrice.Get(CInt(fee.ReturnValue))
        Assert.Null(saved.GetSingleValue(Of Decimal?)(Silos.ClientPrice.Fields.CLIENTPRICE))
        Assert.Equal(Of Integer?)(2, saved.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.CURRENCYID))
    End Sub

    <Fact>
    Public Sub ClientPriceInsert_PutsTheNewYearsFeesOnTheClientsNewYearLetter()
        Dim clientID = NewClient("RF")
        Dim fee = DataLayer().ClientPrice.Save(Nothing, NewLetter(clientID, 2040), 1, 2, 2039, Nothing, 1, 900D, Nothing)
        Assert.True(fee.Success, fee.ExtendedErrorMessage)

        ' ClientPrice_Insert for 2041 must create exactly one 2041 letter for this client, with
        ' status Not Ready To Send. The fee saved on the 2040 letter is carried onto it.
        Assert.True(DataLayer().ClientPrice_Insert.Execute(2041).Success)
        Dim letters = DataLayer().EngagementLetter_List.Get(Nothing, 2041, clientID)
        Assert.Equal(1, letters.Data.Rows.Count)
        Assert.Equal("Not Ready To Send", letters.Data.Rows(0).Field(Of String)(Silos.EngagementLetter_List.Fields.ENGAGEMENTLETTERSTATUSNAME))
        Dim fees = DataLayer().ClientPrice_List.Get(2041, clientID, False)
        ' Matching letter ids show that the 2041 fee row hangs on the letter that was just
        ' created.
        Assert.Equal(letters.Data.Rows(0).Field(Of Integer?)(Silos.EngagementLetter_List.Fields.ENGAGEMENTLETTERID), fees.Data.Rows(0).Field(Of Integer?)(Silos.ClientPrice_List.Fields.ENGAGEMENTLETTERID))
    End Sub

    <Fact>
    Public Sub WebCaptionAndHelpText_Edited_AreListedUnderTheirScreen()
        ' Web Captions, filtered on the seeded TDO version with its check boxes clear
        Dim captions = DataLayer().TaxReturnTypeCaption_All.Get(Nothing, 4)
        Assert.True(captions.Success, captions.ExtendedErrorMessage)
        ' Single requires caption 4 to appear exactly once under version 4. Its QUESTIONID is then
        ' checked as 4.
        Dim caption = captions.Data.AsEnumerable().Single(Function(r) r.Field(Of Integer?)(Silos.TaxReturnTypeCaption_All.Fields.CAPTIONID) = 4)
        Assert.Equal(Of Integer?)(4, caption.Field(Of Integer?)(Silos.TaxReturnTypeCaption_All.Fields.QUESTIONID))
        Dim text = caption.Field(Of String)(Silos.TaxReturnTypeCaption_All.Fields.CAPTION)
        ' Reuses the row's TAXRETURNTYPECAPTIONID, so the save updates the existing caption
        ' instead of adding one. The original text is kept for the restore in the Finally block.
        Dim edited = DataLayer().TaxReturnTypeCaption.Save(text & " (edited)", 4, caption.Field(Of Integer?)(Silos.TaxReturnTypeCaption_All.Fields.TAXRETURNTYPECAPTIONID), 4, Nothing, Nothing, Nothing, Nothing)
        Assert.True(edited.Success, edited.ExtendedErrorMessage)
        ' its Help Text >> button saves a help text under the caption's id
        Dim help = DataLayer().HelpText.Save(4, Nothing, "Setup help", Nothing, True, Nothing)
        Assert.True(help.Success, help.ExtendedErrorMessage)
        Try
            ' Re-reads the list after the help text is saved. HASHELPTEXTID must now be True for
            ' caption 4.
            Assert.True(DataLayer().TaxReturnTypeCaption_All.Get(Nothing, 4).Data.AsEnumerable().Single(Function(r) r.Field(Of Integer?)(Silos.TaxReturnTypeCaption_All.Fields.CAPTIONID) = 4).Field(Of Boolean)(Silos.TaxReturnTypeCaption_All.Fields.HASHELPTEXTID))
            ' Help Text, filtered on the caption's screen (US Interest)
            Assert.Contains(DataLayer().HelpText_All.Get(Nothing, 36).Data.AsEnumerable(), Function(r) r.Field(Of Integer?)(Silos.HelpText_All.Fields.HELPTEXTID) = CInt(help.ReturnValue))
        Finally
            ' Deletes the help text, then saves the caption's original text back, so the seeded
            ' data is left as it was found.
            DataLayer().HelpText.Delete(CInt(help.ReturnValue))
            DataLayer().TaxReturnTypeCaption.Save(text, 4, caption.Field(Of Integer?)(Silos.TaxReturnTypeCaption_All.Fields.TAXRETURNTYPECAPTIONID), 4, Nothing, Nothing, Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub CCHExportImportInfo_ExportFieldsTab_ListsTheSeededWorksheetsFields()
        ' Opens the data layer through SignIn only when no earlier test has opened it. The Assert
        ' expects Nothing back from OpenDataLayer.
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        ' Sets WFSV.CurrentUser before the main form is built and the menu option is opened.
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        ' App.MainForm is shared static state, also set by DialogsTests. It is saved here and
        ' restored in the Finally block.
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                ' This is a WinForms timer, so it ticks only while a message loop runs, such as a
                ' modal dialog's. Every 500 ms it closes the last open form other than the main
                ' form, so a dialog raised while the screen opens cannot hold up the test.
                Using closer As New Timer With {.Interval = 500}
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot form)?.Close()
                    closer.Start()
                    form.OpenMenuOption("DBFragmentField_Details")
                    ' TryCast gives Nothing if another kind of screen, or no screen, is current,
                    ' and the NotNull assert reports that.
                    Dim screen = TryCast(form.ScreenDock.CurrentScreen?.Configuration, FragmentFieldDetails.Configuration)
                    Assert.NotNull(screen)
                    Dim fields = DirectCast(screen.Fields, FragmentFieldDetails.Fields)
                    ' The tab is selected before Refresh so that the refresh loads the grid for
                    ' that tab.
                    fields.Tabs.SelectTab("DBFragmentField")
                    screen.Refresh()
                    Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                    ' The export fields tab must list exactly the two seeded worksheet fields.
                    Assert.Equal(2, fields.DBFragmentFieldGrid.Data.Rows.Count)
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

End Class
