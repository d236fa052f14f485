Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Main
Imports Xunit
Imports BankAccount = TELRAREL.Main.Screens.TaxReturn_BankAccount.Editor

Namespace Screens
    ''' <summary>
    ''' A tax return section editor (TaxReturn_BankAccount.Editor), opened as the program opens it,
    ''' shows the section of the return it is given.
    ''' </summary>
    Public Class ScreensBTests
        Private Class TestMainForm : Inherits MainFormBase
        End Class

        Public Sub New()
            If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
            WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
            If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
        End Sub

        <Fact>
        Public Sub BankAccountEditor_ShowsTheReturnsBankAccount()
            Dim saved = RENNONOR.DataLayer.TaxReturn_BankAccount.Save(Nothing, 1, "12345678", "021000021", Nothing)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)

            ' The dialog is modal: close it once it is up.
            Dim closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                        If dialog IsNot Nothing Then closer.Stop() : dialog.Close()
                                    End Sub
            closer.Start()
            Dim result = App.MainForm.OpenDialog(GetType(BankAccount.Configuration), New BankAccount.SpawnParameters With {.TaxReturnID = saved.ReturnValue})
            closer.Dispose()

            Dim fields = DirectCast(result.Fields, BankAccount.Fields)
            Assert.Equal("12345678", fields.USBankAccountNoTextBox.Value)
            Assert.Equal("021000021", fields.USBankRoutingNoTextBox.Value)
            Assert.Equal(1, fields.USBankYNANswerIDComboBox.SelectedValue)
        End Sub
    End Class
End Namespace
