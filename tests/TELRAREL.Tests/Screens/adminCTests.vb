Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports OptionsEditor = TELRAREL.Main.Screens.DBUser_Options.Editor

''' <summary>
''' The user options editor (DBUser_Options.Editor) shows the change log option that the
''' DBUser_Options silo saved on the signed-in user's row.
''' </summary>
Public Class AdminCTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    <Fact>
    Public Sub UserOptionsEditor_ShowsTheSavedChangeLogOption()
        For Each expected In {True, False}
            Dim saved = RENNONOR.DataLayer.DBUser_Options.Save(1, expected, 1)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)

            ' The dialog is modal: read what it shows once it is up, then close it.
            Dim shown As Boolean? = Nothing
            Dim closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                        If dialog Is Nothing Then Return
                                        closer.Stop()
                                        shown = DirectCast(dialog.Configuration.Fields, OptionsEditor.Fields).HasChangeLogCheckBox.IsChecked
                                        dialog.Close()
                                    End Sub
            closer.Start()
            App.MainForm.OpenDialog(GetType(OptionsEditor.Configuration), New TELRAREL.Main.SpawnParameters)
            closer.Dispose()

            Assert.Equal(expected, shown)
        Next
    End Sub
End Class
