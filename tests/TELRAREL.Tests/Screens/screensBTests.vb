Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports BankAccount = TELRAREL.Main.Screens.TaxReturn_BankAccount.Editor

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
        ' Kept if already set, so one host form serves every test in the run.
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    <Fact>
    Public Sub BankAccountEditor_ShowsTheReturnsBankAccount()
        ' Saves a bank account section; its ReturnValue is what the editor is given below as the
        ' TaxReturnID.
        Dim saved = RENNONOR.DataLayer.TaxReturn_BankAccount.Save(Nothing, 1, "12345678", "021000021", Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' The dialog is modal: read what it shows once it is up, then close it (or the error box).
        Dim shown As Object() = Nothing
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    ' Any form but the main one is taken, not only a DialogForm,
                                    ' so an error message box shown instead of the editor is
                                    ' closed too and the test fails rather than hangs.
                                    Dim open = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot App.MainForm)
                                    If open Is Nothing Then Return
                                    closer.Stop()
                                    ' Fields are read only from the editor; for a message box
                                    ' shown stays Nothing and the final assertion fails.
                                    Dim dialog = TryCast(open, DialogForm)
                                    If dialog IsNot Nothing Then
                                        Dim f = DirectCast(dialog.Configuration.Fields, BankAccount.Fields)
                                        ' SelectedValue is compared with a boxed Integer 1 below,
                                        ' so it must come back as an Integer for Assert.Equal on
                                        ' the Object arrays to match.
                                        shown = {f.USBankAccountNoTextBox.Value, f.USBankRoutingNoTextBox.Value, f.USBankYNANswerIDComboBox.SelectedValue}
                                    End If
                                    open.Close()
                                End Sub
        closer.Start()
        App.MainForm.OpenDialog(GetType(BankAccount.Configuration), New BankAccount.SpawnParameters With {.TaxReturnID = saved.ReturnValue})
        closer.Dispose()

        Assert.Equal(New Object() {"12345678", "021000021", 1}, shown)
    End Sub
End Class
