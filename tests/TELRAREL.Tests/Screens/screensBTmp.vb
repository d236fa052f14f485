Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit

Public Class ScreensBTmp
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    <Fact>
    Public Sub TaxReturnDetailsOpens()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        Dim main As New TestMainForm
        App.MainForm = main
        Dim closer As New Timer With {.Interval = 300}
        AddHandler closer.Tick, Sub()
                                    Dim open = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot App.MainForm)
                                    If open IsNot Nothing Then Console.WriteLine("BOX: " & open.Text & " " & String.Join("|", open.Controls.Cast(Of Control).Select(Function(c) c.Text))) : open.Close()
                                End Sub
        closer.Start()
        main.OpenScreen(GetType(TELRAREL.Main.Screens.TaxReturn.Details.Configuration), New TELRAREL.Main.Screens.TaxReturn.Details.SpawnParameters With {.TaxReturnID = 1})
        Application.DoEvents()
        closer.Dispose()
        Console.WriteLine("SCREENS: " & main.ScreenDock.Screens.Count)
        Dim cfg = main.ScreenDock.CurrentScreen.Configuration
        Console.WriteLine("ABORT: " & cfg.IsAbortAndClose & " " & cfg.AbortMessage)
        Dim f = DirectCast(cfg.Fields, TELRAREL.Main.Screens.TaxReturn.Details.Fields)
        Console.WriteLine("ROWS: " & If(f.TaxReturn_WinScreenGrid.Data Is Nothing, -1, f.TaxReturn_WinScreenGrid.Data.Rows.Count) & " year " & f.TaxYearTextBox.Value & " name " & f.ClientFullNameTextBox.Value)
    End Sub
End Class
