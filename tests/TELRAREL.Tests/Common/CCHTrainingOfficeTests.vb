Imports System.IO
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs
Imports TELRAREL.Main
Imports Xunit
Imports ClientDetails = TELRAREL.Main.Screens.Client.Details

''' <summary>
''' The seeded test database (Config databaseid 1, not the live 172) and CCH's Training office: signed
''' in as the program signs in, a Training office client goes to CCH again and again, a Main Office
''' client is refused by the Client screen.
''' </summary>
Public Class CCHTrainingOfficeTests
    Implements IClassFixture(Of CCHAxcessFixture)

    ''' <summary>
    ''' A concrete main form the test can create, show and set as App.MainForm.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Private ReadOnly _cch As CCHAxcessFixture
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own tick-based suffix
    ''' for its client references (TR, MO, TC).
    ''' </summary>
    Private ReadOnly _tag As String = $"{Environment.TickCount Mod 1000000}"

    Public Sub New(fixture As CCHAxcessFixture)
        _cch = fixture
        ' Opening the data layer must return Nothing. User 1 is then loaded as WFSV.CurrentUser
        ' before any save or screen runs.
        Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>Adds or changes a client as the Client screen saves it (office 2 is the seeded Training).</summary>
    Private Shared Function SaveClient(clientID As Integer?, clientRef As String, email As String, officeID As Integer?) As Integer
        ' officeID is the tenth argument, followed later by the email and a fixed SSN. A Nothing
        ' clientID creates a client; any other value updates that client.
        Dim saved = RENNONOR.DataLayer.Client.Save(1, Nothing, clientID, clientRef, Nothing, "Tess", True, "Training", Nothing, officeID, Nothing, Nothing, Nothing, False, 1, Nothing, False, email, "123-45-6789", False)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        ' An update returns the ID it was given; a create returns the new ID from ReturnValue.
        Return If(clientID, CInt(saved.ReturnValue))
    End Function

    <Fact>
    Public Sub TrainingOfficeClient_ChangedAndExportedAgain_UpdatesCCH_AndItsTDOExportsAgain()
        Dim clientRef As String = $"TR{_tag}"
        Dim clientID As Integer = SaveClient(Nothing, clientRef, "before@127.0.0.1", 2)
        Assert.True(RENNONOR.DataLayer.Client_ReadyToSendToCCH.Execute(clientID, 1).Success)
        ' This job result isn't checked; the loop below checks the export log statuses instead.
        JobManager.Execute(jobID:=Constants.Enums.DBScheduleJob.CustomCCHClientExportzalvonixTELRAREL)
        ' Changes the email after the first export, so the later exports must carry the new
        ' address.
        SaveClient(clientID, clientRef, "after@127.0.0.1", 2)

        ' Its return, rolled over in CCH's Training office, is imported; the TDO screen's Export To CCH
        ' queues the return and its client, twice.
        Directory.CreateDirectory(Path.Combine(_cch.DataFolder, "returns"))
        ' Built like HoldReturn in CCHJobTests, but with ReturnGroupName set to "Training".
        Dim returnFile As String = Path.Combine(_cch.DataFolder, "returns", $"{clientRef}.xml")
        Call New XDocument(New XElement("TaxReturn", New XElement("ReturnHeader", New XAttribute("ClientID", clientRef), New XAttribute("TaxYear", Date.Today.Year - 1),
            New XAttribute("ReturnType", "I"), New XAttribute("ReturnGroupName", "Training"), New XAttribute("Country", "US"), New XAttribute("OfficeName", "Training"),
            New XAttribute("BusinessUnitName", "Tax"), New XAttribute("ConfigurationSet", "Default"), New XAttribute("ReturnVersion", 1),
            New XAttribute("EINorSSN", "123-45-6789"), New XAttribute("ControlNumber", 0)))).Save(returnFile)
        ' The import must create the taxreturn row that the next query reads.
        JobManager.Execute(jobID:=Constants.Enums.DBScheduleJob.CustomCCHTaxReturnImportzalvonixTELRAREL)
        Dim taxReturnID As Integer = CInt(CCHAxcessFixture.Sql("SELECT taxreturnid FROM taxreturn WHERE clientid = @p0", clientID))
        ' The imported return has to be marked as a Training office return.
        Assert.True(RENNONOR.DataLayer.TaxReturn.Get(taxReturnID).GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISTRAININGOFFICE))
        ' Two rounds of the same steps: queue the return and the client, then export the return
        ' before the client. The second round shows that a pair already sent can be sent again.
        For Each time In {1, 2}
            Assert.True(RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.Execute(taxReturnID, Nothing, 1).Success)
            Assert.True(RENNONOR.DataLayer.Client_ReadyToSendToCCH.Execute(clientID, 1).Success)
            JobManager.Execute(jobID:=Constants.Enums.DBScheduleJob.CustomCCHTaxReturnExportzalvonixTELRAREL)
            JobManager.Execute(jobID:=Constants.Enums.DBScheduleJob.CustomCCHClientExportzalvonixTELRAREL)
            ' Joins the newest client export status and the newest return export status, e.g. "1
            ' 12". If either subquery finds no row, the concatenation is NULL and CStr of the
            ' DBNull throws.
            Assert.Equal("1 12", CStr(CCHAxcessFixture.Sql("SELECT (SELECT clientexportstatusid FROM cchclientexportlog WHERE clientid = @p0 ORDER BY clientexportlogid DESC LIMIT 1) || ' ' || " &
                                                           "(SELECT cchexportstatusid FROM cchtaxreturnexportlog WHERE taxreturnid = @p1 ORDER BY taxreturnexportlogid DESC LIMIT 1)", clientID, taxReturnID)))
        Next

        ' After both rounds, CCH must hold the changed email and the Training office for this
        ' client.
        Dim held = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(_cch.DataFolder, "clients.json")))(clientRef)
        Assert.Equal("after@127.0.0.1 Training", $"{held("EmailList")(0).Value(Of String)("EmailAddress")} {held("Individual").Value(Of String)("OfficeName")}")
        ' The return file's header must still name the Training office after the exports.
        Assert.Equal("Training", XDocument.Load(returnFile).Descendants("ReturnHeader").First().Attribute("OfficeName").Value)
    End Sub

    <Fact>
    Public Sub ClientScreen_RefusesAMainOfficeClient_AndPassesATrainingOneOn_InTheTestDatabase()
        ' Office 1 is Main Office and office 2 is Training, per SaveClient's note.
        Dim clientID As Integer = SaveClient(Nothing, $"MO{_tag}", Nothing, 1)
        Dim trainingClientID As Integer = SaveClient(Nothing, $"TC{_tag}", Nothing, 2)
        Dim shown As New List(Of String)
        ' Saved here and restored in Finally so that later tests see the original main form.
        Dim previous = App.MainForm
        ' The timer polls every 100 ms while a modal message box pumps messages. Each tick records
        ' the text of every open RadMessageBoxForm and answers it No.
        Using form As New TestMainForm, closer As New Timer With {.Interval = 100}
            App.MainForm = form
            form.Show()
            AddHandler closer.Tick, Sub()
                                        ' ToList takes a snapshot first, because setting
                                        ' DialogResult closes the box and changes OpenForms.
                                        For Each box In Application.OpenForms.OfType(Of Telerik.WinControls.RadMessageBoxForm).ToList
                                            shown.Add(box.MessageText)
                                            ' Answering No declines the export question, so the
                                            ' Training client's click stops there.
                                            box.DialogResult = DialogResult.No
                                        Next
                                    End Sub
            closer.Start()
            Try
                For Each id In {clientID, trainingClientID}
                    ' The newly opened Client screen is the last one in ScreenDock, and its Fields
                    ' give the button.
                    form.OpenScreen(GetType(ClientDetails.Configuration), New ClientDetails.SpawnParameters With {.ClientID = id})
                    Dim f = DirectCast(form.ScreenDock.Screens.Last.Configuration.Fields, ClientDetails.Fields)
                    ' OnClick is a protected Button method, so reflection calls it to raise Click
                    ' as a user click would.
                    GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                        Invoke(f.MarkAsReadyToSendToCCHButton.ButtonControl, {EventArgs.Empty})
                Next
            Finally
                App.MainForm = previous
            End Try
        End Using
        ' A Training office client passes on to the export's own question (answered No).
        Assert.Equal({"Only the live database can export a non-training office Client", "Are you sure you want to export these Client details to CCH?"}, shown)
        ' The refused Main Office client must still not be flagged ready to send.
        Assert.False(CBool(CCHAxcessFixture.Sql("SELECT isreadytosendtocch FROM client WHERE clientid = @p0", clientID)))
    End Sub
End Class
