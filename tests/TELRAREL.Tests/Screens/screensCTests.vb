Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports VirtualCurrency = TELRAREL.Main.Screens.TaxReturn_VirtualCurrency.Editor

''' <summary>
''' A tax return question editor (TaxReturn_VirtualCurrency.Editor), opened as the program opens it,
''' shows the answer saved on the return it is given.
''' </summary>
Public Class ScreensCTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    <Fact>
    Public Sub VirtualCurrencyEditor_ShowsTheReturnsNotes()
        Dim saved = RENNONOR.DataLayer.TaxReturn_VirtualCurrency.Save(Nothing, "Two wallets", Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' The dialog is modal: read what it shows once it is up, then close it.
        Dim shown As Object = Nothing
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                    If dialog Is Nothing Then Return
                                    closer.Stop()
                                    shown = DirectCast(dialog.Configuration.Fields, VirtualCurrency.Fields).VirtualCurrencyNotesTextBox.Value
                                    dialog.Close()
                                End Sub
        closer.Start()
        App.MainForm.OpenDialog(GetType(VirtualCurrency.Configuration), New VirtualCurrency.SpawnParameters With {.TaxReturnID = saved.ReturnValue})
        closer.Dispose()

        Assert.Equal("Two wallets", shown)
    End Sub
End Class
