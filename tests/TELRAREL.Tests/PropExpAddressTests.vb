Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports AddressEditor = TELRAREL.Main.Screens.Address.Editor

''' <summary>
''' The address editor as a rental property's "&gt;&gt;" opens it for a new address: Save (Alt+S)
''' with no country, street or town saves nothing, so the property's country lookup afterwards is
''' never handed an address without a country.
''' </summary>
Public Class PropExpAddressTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    <Fact>
    Public Sub EmptyAddress_IsNotSaved()
        ' The dialog is modal: press Alt+S once it is up, read the ID it holds, then close it.
        Dim savedID As Integer? = -1
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                    If dialog Is Nothing Then Return
                                    closer.Stop()
                                    dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                                    savedID = DirectCast(dialog.Configuration.Fields, AddressEditor.Fields).AddressID
                                    If dialog.Visible Then dialog.Close()
                                End Sub
        closer.Start()
        App.MainForm.OpenDialog(GetType(AddressEditor.Configuration), New AddressEditor.SpawnParameters)
        closer.Dispose()

        Assert.Null(savedID)
    End Sub
End Class
