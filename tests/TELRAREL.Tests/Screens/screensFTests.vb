Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports ConfigEditor = TELRAREL.Main.Screens.Config.Editor

''' <summary>
''' Tools > Total Tax Options (Config.Editor), opened as the menu opens it (no ConfigID), shows the
''' one Config row.
''' </summary>
Public Class ScreensFTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    <Fact>
    Public Sub ConfigEditor_ShowsTheConfigRow()
        ' Takes the first Config row; the menu opens the editor with no ConfigID, and the test
        ' expects it to show this row.
        Dim row = RENNONOR.DataLayer.Config.Get().Data.Rows(0)
        Dim expected As String = row.Field(Of String)(TELRAREL.Common.DAL.Silos.Config.Fields.TESTEMAILADDRESS)
        ' Without a stored address, a match below would not show that the row was loaded.
        Assert.NotNull(expected)

        ' The dialog is modal: read what it shows once it is up, then close it.
        Dim shownID As Integer? = Nothing, shown As Object = Nothing
        ' The dialog is modal: this UI-thread timer reads its fields and closes it, and OpenDialog
        ' returns only after that.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                    If dialog Is Nothing Then Return
                                    closer.Stop()
                                    Dim f = DirectCast(dialog.Configuration.Fields, ConfigEditor.Fields)
                                    ' ConfigID shows which row the editor loaded, since the spawn
                                    ' parameters named none.
                                    shownID = f.ConfigID
                                    shown = f.TestEmailAddressTextBox.Value
                                    dialog.Close()
                                End Sub
        closer.Start()
        ' The type is looked up by the menu option's name, as the menu does, rather than taken
        ' with GetType.
        App.MainForm.OpenDialog(MainForm.GetScreenConfigurationType("Config_Editor"), New ConfigEditor.SpawnParameters)
        closer.Dispose()

        ' Both the ID and the address must match the row read at the start.
        Assert.Equal(row.Field(Of Integer)(TELRAREL.Common.DAL.Silos.Config.Fields.CONFIGID), shownID)
        Assert.Equal(expected, shown)
    End Sub
End Class
