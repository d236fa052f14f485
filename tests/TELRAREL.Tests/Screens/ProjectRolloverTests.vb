Imports Microsoft.Data.SqlClient
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports CopyEditor = TELRAREL.Main.Screens.Project_Copy.Editor

''' <summary>
''' Projects > Project Rollover with no client: a project named without its year is copied under
''' its own name beside one named with its year, and a second run copies nothing.
''' </summary>
Public Class ProjectRolloverTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    <Fact>
    Public Sub ProjectRollover_NoClient_CopiesAProjectNamedWithoutItsYear_Once()
        ' The GUID suffix gives a client whose projects no other run shares.
        Dim name As String = "Nakamura " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim client = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, name, Nothing, "Rollover", True, name, Nothing, 1, Nothing, 1, 2, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        ' Two projects in the source year: one whose name carries that year and one whose name
        ' does not.
        For Each projectName In {name & " 2013 Return", name & " 1040 P5"}
            Assert.True(RENNONOR.DataLayer.Project.Save(Nothing, 1, 1, Nothing, 2, Nothing, projectName, 1, 2013, 2013, Nothing, client.ReturnValue, False, Nothing, Nothing).Success)
        Next
        ' Returns the client's projects in the target year, sorted and joined with '|'. With no
        ' rows, string_agg gives NULL, which becomes an empty string.
        Dim copies = Function()
                         Using conn As New SqlConnection(SqlClientTests.ConnectionString)
                             conn.Open()
                             Using cmd As New SqlCommand("SELECT string_agg(projectname, '|' ORDER BY projectname) FROM project WHERE clientid = @p0 AND taxyearfrom = 2012", conn)
                                 cmd.Parameters.AddWithValue("@p0", client.ReturnValue)
                                 Return cmd.ExecuteScalar().ToString()
                             End Using
                         End Using
                     End Function
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                ' Two runs: the second must find the copies already made and add nothing, so the
                ' same string is expected after each run.
                For run = 1 To 2
                    ' The screen as Project Rollover opens it with no client filter; a refusal's message box is closed.
                    Using opener As New Timer With {.Interval = 200}, okCloser As New Timer With {.Interval = 200}
                        AddHandler okCloser.Tick, Sub() Application.OpenForms.OfType(Of Telerik.WinControls.RadMessageBoxForm).LastOrDefault()?.Close()
                        AddHandler opener.Tick, Sub()
                                                    Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                                    If dialog Is Nothing Then Return
                                                    opener.Stop()
                                                    Dim f = DirectCast(dialog.Configuration.Fields, CopyEditor.Fields)
                                                    f.CopyFromTaxYearComboBox.SelectedValue = 2013
                                                    f.CopyToTaxYearComboBox.SelectedValue = 2012
                                                    okCloser.Start()
                                                    ' Alt+S saves. A dialog that stayed open, for
                                                    ' example after a refusal, is closed so OpenDialog
                                                    ' can return.
                                                    dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                                                    If dialog.Visible Then dialog.Close()
                                                End Sub
                        opener.Start()
                        ' ClientID is Nothing, as Project Rollover opens it, so the copy is not
                        ' filtered by client; only this client's projects are checked.
                        form.OpenDialog(GetType(CopyEditor.Configuration), New CopyEditor.SpawnParameters With {.ClientID = Nothing})
                    End Using
                    ' The year in one name is replaced by the target year, and the other name is
                    ' copied unchanged. In sorted order the P5 copy comes first.
                    Assert.Equal($"{name} 1040 P5|{name} 2012 Return", copies())
                Next
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
