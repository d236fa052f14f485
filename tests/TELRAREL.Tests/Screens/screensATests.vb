Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports AddressEditor = TELRAREL.Main.Screens.Address.Editor

''' <summary>
''' The address editor (Address.Editor), opened as the tax screens open it, shows the address it is
''' given.
''' </summary>
Public Class ScreensATests
    ''' <summary>
    ''' A bare subclass, so App.MainForm has a form to open dialogs on without building the
    ''' program's full main form.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        ' The data layer is opened once and kept in RENNONOR.DataLayer across tests; a Nothing
        ' result from OpenDataLayer counts as success.
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    <Fact>
    Public Sub AddressEditor_ShowsTheAddress()
        Dim saved = RENNONOR.DataLayer.Address.Save(Nothing, "Shelbyville", Nothing, Nothing, "90210", Nothing, Nothing, "Flat 2", "7 Elm Road")
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' The dialog is modal: read what it shows once it is up, then close it.
        Dim shown As Object() = Nothing
        ' OpenDialog blocks until the dialog closes, so this timer, ticking on the message loop
        ' the modal dialog runs, reads the fields and closes it; ticks before the dialog appears
        ' just return.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                    If dialog Is Nothing Then Return
                                    closer.Stop()
                                    Dim f = DirectCast(dialog.Configuration.Fields, AddressEditor.Fields)
                                    shown = {f.StreetAddressTextBox.Value, f.TownTextBox.Value, f.PostCodeTextBox.Value}
                                    dialog.Close()
                                End Sub
        closer.Start()
        ' The editor is given the ID of the address saved above, as its ReturnValue.
        App.MainForm.OpenDialog(GetType(AddressEditor.Configuration), New AddressEditor.SpawnParameters With {.AddressID = saved.ReturnValue})
        closer.Dispose()

        ' The order matches the array built in the tick; if no dialog appeared, shown is still
        ' Nothing and this fails.
        Assert.Equal(New Object() {"7 Elm Road", "Shelbyville", "90210"}, shown)
    End Sub
End Class
