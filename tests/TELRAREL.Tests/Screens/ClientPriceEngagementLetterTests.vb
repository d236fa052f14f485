Imports Microsoft.Data.SqlClient
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports ClientPriceEditor = TELRAREL.Main.Screens.ClientPrice.Editor

''' <summary>
''' Client Service Fee: the editor offers the chosen client's engagement letters only, and a fee
''' saved on one of them reads back with that letter.
''' </summary>
Public Class ClientPriceEngagementLetterTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>Opens the editor as Add Client Service Fee does for a client, and works it once it shows.</summary>
    Private Shared Sub InEditor(clientID As Integer, work As Action(Of DialogForm, ClientPriceEditor.Fields))
        ' The main form is shown and the timer started before the modal OpenDialog call; the tick
        ' runs the work and closes the dialog in Finally, so OpenDialog returns even when the work
        ' throws.
        Dim previous = App.MainForm
        Using form As New TestMainForm, opener As New Timer With {.Interval = 200}
            App.MainForm = form
            form.Show()
            AddHandler opener.Tick, Sub()
                                        Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                        If dialog Is Nothing Then Return
                                        opener.Stop()
                                        Try
                                            work(dialog, DirectCast(dialog.Configuration.Fields, ClientPriceEditor.Fields))
                                        Finally
                                            If dialog.Visible Then dialog.Close()
                                        End Try
                                    End Sub
            opener.Start()
            Try
                form.OpenDialog(GetType(ClientPriceEditor.Configuration), New ClientPriceEditor.SpawnParameters With {.ClientID = clientID})
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    Private Shared Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    <Fact>
    Public Sub FeeEditor_OffersOnlyTheClientsLettersAndSavesThePickedOne()
        ' Three clients with unique last names are inserted directly.
        Dim clients = (From i In {1, 2, 3} Select CInt(Scalar("INSERT INTO client (firstname, lastname, officeid, isactive) VALUES ('Fee', @p0, 1, true) RETURNING clientid", Guid.NewGuid().ToString("N")))).ToArray
        ' With i taken from {0, 0, 1}, client 0 gets two letters with currency 3 - 0 = 3, client 1
        ' gets one with currency 1, and client 2 gets none.
        Dim letters = (From i In {0, 0, 1} Select CInt(Scalar("INSERT INTO engagementletter (currencyid, calendaryear, clientid, officeid) VALUES (@p1, 2026, @p0, 1) RETURNING engagementletterid", clients(i), 3 - 2 * i))).ToArray
        ' The cache is expired so the editor's lookups include the rows just inserted.
        RENNONOR.DataLayer.ExpireAllCache()
        Dim offered As New List(Of Integer())
        Dim year, currency As Integer?
        For Each client In clients
            InEditor(client, Sub(dialog, f)
                                 ' The letter IDs the combo offers are recorded for every client
                                 ' before anything is picked.
                                 offered.Add((From row In f.EngagementLetterIDComboBox.Data Select row.Field(Of Integer)("ENGAGEMENTLETTERID")).ToArray)
                                 ' Only the first client's editor goes on to save a fee.
                                 If client <> clients(0) Then Return
                                 f.EngagementLetterIDComboBox.SelectedValue = letters(1)
                                 ' Picking a letter fills in its calendar year and currency, which
                                 ' are captured here and checked as 2026 and 3.
                                 year = f.CalendarYear
                                 currency = f.CurrencyID
                                 f.ProjectTypeIDComboBox.SelectedValue = 1
                                 f.ProjectComplexityIDComboBox.SelectedValue = 2
                                 f.TaxYearFromComboBox.SelectedValue = 2025
                                 f.FormQtyTextBox.Value = 1
                                 f.ClientPriceTextBox.Value = 1500D
                                 ' Alt+S saves the fee through the dialog's key handler.
                                 dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                             End Sub)
        Next
        Assert.Equal({letters(0), letters(1)}, offered(0))
        Assert.Equal({letters(2)}, offered(1))
        ' A client without letters is offered none at all.
        Assert.Empty(offered(2))
        Assert.Equal(2026, year)
        Assert.Equal(3, currency)
        ' The stored fee carries the letter that was picked, not the client's other one.
        Assert.Equal(letters(1), Scalar("SELECT engagementletterid FROM clientprice WHERE clientid = @p0", clients(0)))
    End Sub

End Class
