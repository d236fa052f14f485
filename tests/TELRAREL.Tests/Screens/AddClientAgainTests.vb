Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports ClientDetails = TELRAREL.Main.Screens.Client.Details
Imports ClientList = TELRAREL.Main.Screens.Client.List

''' <summary>
''' Clients > Add Client, Save, then Add Client again: the second Add opens an empty Client Details
''' beside the saved client's, and the client saved there is a second client.
''' </summary>
Public Class AddClientAgainTests
    ''' <summary>
    ''' An empty subclass gives the tests a concrete main form to host screens.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' The data layer is shared across tests, so it is opened only when still unset; OpenDataLayer
    ''' returns Nothing on success. User 1 becomes the current user.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>
    ''' The protected OnClick of the underlying WinForms button is invoked through reflection,
    ''' raising Click without focus or mouse input.
    ''' </summary>
    Private Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub AddClient_AfterASave_OpensANewClient()
        ' The previous main form is restored in Finally so later tests are not left pointing at
        ' this disposed form.
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(ClientList.Configuration), New ClientList.SpawnParameters, False)
                ' The add button is taken from the list screen once and clicked twice, so the
                ' second Add comes from the same list while the first Details tab is still open.
                Dim addButton = DirectCast(form.ScreenDock.Screens.Last.Configuration.Fields, ClientList.Fields).AddClientButton
                Dim ids As New List(Of Integer?)
                For Each name In {"First", "Second"}
                    Click(addButton)
                    Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, ClientDetails.Fields)
                    ' Each Add must open Details without a ClientID, meaning an unsaved client.
                    Assert.Null(f.ClientID)
                    f.FirstNameTextBox.Value = name
                    f.LastNameTextBox.Value = "Added" & Guid.NewGuid().ToString("N").Substring(0, 6)
                    f.OfficeIDComboBox.SelectedValue = 1
                    Click(f.MainSaveButton)
                    Assert.NotNull(f.ClientID)
                    ids.Add(f.ClientID)
                Next
                ' Distinct IDs show that the second Save inserted a new client rather than
                ' updating the first.
                Assert.NotEqual(ids(0), ids(1))
                Using conn As New Microsoft.Data.SqlClient.SqlConnection(SqlClientTests.ConnectionString)
                    conn.Open()
                    For i = 0 To 1
                        Using cmd As New Microsoft.Data.SqlClient.SqlCommand("SELECT firstname FROM client WHERE clientid = @p0", conn)
                            cmd.Parameters.AddWithValue("@p0", ids(i))
                            ' Each saved ID must hold the first name typed in its own round.
                            Assert.Equal({"First", "Second"}(i), cmd.ExecuteScalar())
                        End Using
                    Next
                End Using
                ' The first client opened again is the tab that saved it.
                Dim count = form.ScreenDock.Screens.Count
                ' Opening Details for the first client must reuse its existing tab: the screen
                ' count stays the same and the current screen shows that ID.
                form.OpenScreen(GetType(ClientDetails.Configuration), New ClientDetails.SpawnParameters With {.ClientID = ids(0)}, False)
                Assert.Equal(count, form.ScreenDock.Screens.Count)
                Assert.Equal(ids(0), DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, ClientDetails.Fields).ClientID)
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
