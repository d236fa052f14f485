Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports TELRAREL.Tests.TaxReturnFileHouseholdStateTests
Imports Xunit
Imports Paid = TELRAREL.Main.Screens.TaxReturn_NonUSTaxPaid.Editor
Imports Payment = TELRAREL.Main.Screens.TaxPayment_NonUS.Editor

''' <summary>
''' Non-US Tax Paid with an answer changed and not saved, then a payment row's ">>" and Save in
''' its editor: the answer stays, and the grid shows the saved amount.
''' </summary>
Public Class NonUSTaxPaidEditRowTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' Runs before each test: it opens the shared data layer once and signs in user 1.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    <Fact>
    Public Sub EditedRow_KeepsTheUnsavedAnswer()
        ' A new tax return with one saved payment of 100, so the grid opens with one row whose
        ' amount is 100.
        Dim taxReturnID = TaxReturnFileHouseholdStateTests.NewTaxReturnID()
        Assert.True(RENNONOR.DataLayer.TaxPayment_NonUS.Save(Nothing, taxReturnID, 1, 1, 1, 1, Date.Today, 2, 100D, 1).Success)
        ' Filled inside the dialogs and asserted only once the main form is gone.
        Dim answer As Integer? = Nothing
        Dim amount As Object = Nothing
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                ' Opening is passed as an action, so the same helper can also open the nested
                ' payment editor from a grid click.
                InDialog(Sub() form.OpenDialog(GetType(Paid.Configuration), New Paid.SpawnParameters With {.TaxReturnID = taxReturnID}),
                         Sub(dialog)
                             Dim f = DirectCast(dialog.Configuration.Fields, Paid.Fields)
                             ' The answer is changed and not saved before the child editor opens;
                             ' it must survive the grid refresh that follows the child's save.
                             f.NonUSTaxReturnYNAnswerIDComboBox.SelectedValue = 1
                             Dim v = f.Grid.Controls.OfType(Of DataGridView).Single
                             InDialog(Sub()
                                          ' Row 0's edit button cell is made current, then
                                          ' OnCellContentClick is raised for it, as a click on the
                                          ' ">>" button does.
                                          v.CurrentCell = v.Rows(0).Cells("GRID_EDITTAXPAYMENT_NONUSBUTTON")
                                          GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                              Invoke(v, {New DataGridViewCellEventArgs(v.CurrentCell.ColumnIndex, 0)})
                                      End Sub,
                                      Sub(child)
                                          Dim p = DirectCast(child.Configuration.Fields, Payment.Fields)
                                          ' 250 replaces the saved 100, so seeing 250 in the grid
                                          ' shows the row was reloaded after the save.
                                          p.TaxAmtTextBox.Value = 250D
                                          TaxReturnFileHouseholdStateTests.Click(p.MainSaveButton)
                                      End Sub)
                             ' Read after the child dialog has closed, from the parent that is
                             ' still open.
                             answer = f.NonUSTaxReturnYNAnswerIDComboBox.SelectedValue
                             amount = v.Rows(0).Cells("TAXAMT").Value
                         End Sub)
            Finally
                App.MainForm = previous
            End Try
        End Using
        Assert.Equal(1, answer)
        Assert.Equal(250D, CDec(amount))
    End Sub
End Class
