Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports ClientDetails = TELRAREL.Main.Screens.Client.Details
Imports ClientList = TELRAREL.Main.Screens.Client.List

''' <summary>
''' A client open with an unsaved Middle Name, then ">>" on the same client in Clients: its tab is
''' shown with the edit kept and Save offered, and Save stores it.
''' </summary>
Public Class ReopenUnsavedClientTests
    ''' <summary>
    ''' An empty subclass gives the test a main form made only of the base form's behaviour, with
    ''' none of the application's own screens or menus wired in.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. The data layer is
    ''' shared and opened only when no earlier test has opened it; OpenDataLayer's result is
    ''' asserted to be Nothing, so any other result fails the test here. User 1 is then made the
    ''' current user for the screens.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>
    ''' Calls the protected OnClick of the WinForms button inside the wrapper through reflection, so
    ''' its Click handlers run as they would for a user's click.
    ''' </summary>
    Private Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub ReopenClient_WithUnsavedEdits_KeepsThemForSave()
        ' The "RU" code takes a random number from 1 to 99998 and the last name a fresh
        ' 8-character Guid fragment, so repeated runs on the same database add new clients rather
        ' than clashing with old ones.
        Dim client = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, "RU" & New Random().Next(1, 99999), Nothing, "Rita", True, "Reopen " & Guid.NewGuid().ToString("N").Substring(0, 8), Nothing, 1, Nothing, 1, 2, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        ' Both opens of the details screen below use this one object, so the second open asks for
        ' the same client as the first.
        Dim spawn As New ClientDetails.SpawnParameters With {.ClientID = CInt(client.ReturnValue)}
        ' App.MainForm is global; the earlier form is put back in the Finally so other tests do
        ' not see this one.
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                ' The Clients list is opened first and kept, so there is a screen to switch back
                ' to before the client is opened again.
                form.OpenScreen(GetType(ClientList.Configuration), New ClientList.SpawnParameters, False)
                Dim list = form.ScreenDock.CurrentScreen
                form.OpenScreen(GetType(ClientDetails.Configuration), spawn, False)
                Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, ClientDetails.Fields)
                f.MiddleNameTextBox.Value = "Kept"
                ' Switching tabs leaves the details screen open, with its unsaved Middle Name
                ' still in the box.
                form.ScreenDock.SelectScreen(list)
                form.OpenScreen(GetType(ClientDetails.Configuration), spawn, False)
                ' Assert.Same proves the second open brought back the existing screen: a newly
                ' built screen would have its own Fields object and would have lost the edit.
                Assert.Same(f, form.ScreenDock.CurrentScreen.Configuration.Fields)
                Assert.Equal("Kept", f.MiddleNameTextBox.Value)
                Assert.Equal(PermissionType.Available, f.MainSaveButton.ControlPermissions.CurrentPermissionType)
                Click(f.MainSaveButton)
                Assert.False(form.IsModal)
                ' The stored value is read with plain SQL rather than through the data layer, so
                ' the check covers what actually reached the table.
                Using conn As New Microsoft.Data.SqlClient.SqlConnection(SqlClientTests.ConnectionString)
                    conn.Open()
                    Using cmd As New Microsoft.Data.SqlClient.SqlCommand("SELECT middlename FROM client WHERE clientid = @p0", conn)
                        cmd.Parameters.AddWithValue("@p0", spawn.ClientID)
                        Assert.Equal("Kept", cmd.ExecuteScalar())
                    End Using
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
