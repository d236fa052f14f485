Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports PFICSaleEditor = TELRAREL.Main.Screens.TaxPFICSale.Editor
Imports PropertyEditor = TELRAREL.Main.Screens.TaxProperty.Editor

''' <summary>
''' A TDO submission's entity editors as the program opens them from their sections.
''' </summary>
Public Class TaxEntityEditorTests
    ''' <summary>
    ''' An empty subclass gives the tests a main form made only of the base form's behaviour.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        ' Activity logging is replaced by a handler that does nothing, so the editors can log
        ' without side effects during the tests.
        WFSV.LogUserActivity = Sub(text)
                               End Sub
    End Sub

    ''' <summary>
    ''' Starts a return for the given client and year through TaxReturn_Start and hands back the new
    ''' ID from ReturnValue; a failed save fails the test at once and shows the data layer's error
    ''' text.
    ''' </summary>
    Private Shared Function NewTaxReturnID(clientID As Integer, taxYear As Integer) As Integer
        Dim taxReturn = RENNONOR.DataLayer.TaxReturn_Start.Save(Nothing, clientID, taxYear, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Return CInt(taxReturn.ReturnValue)
    End Function

    ''' <summary>
    ''' The random "TE" code, from 1 to 99998, keeps clients added by different runs apart.
    ''' </summary>
    Private Shared Function NewClientID() As Integer
        Dim client = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, "TE" & New Random().Next(1, 99999), Nothing, "Ella", True, "Entity", Nothing, 1, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Return CInt(client.ReturnValue)
    End Function

    ''' <summary>Opens an editor dialog on a shown main form and works it once it shows.</summary>
    Private Shared Sub InDialog(configurationType As Type, spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters, work As Action(Of DialogForm))
        ' OpenDialog does not return until its dialog closes, so the work cannot run after it. A
        ' WinForms Timer instead ticks every 200 ms on the UI thread while the dialog's message
        ' loop runs. It picks the last open DialogForm, stops itself so the work runs only once,
        ' and closes the dialog afterwards so OpenDialog can return. If the work throws, the
        ' dialog is still closed and the exception reaches the test.
        Dim previous = App.MainForm
        Using form As New TestMainForm, opener As New Timer With {.Interval = 200}
            App.MainForm = form
            form.Show()
            ' Until a dialog is open the tick returns and the timer keeps polling.
            AddHandler opener.Tick, Sub()
                                        Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                        If dialog Is Nothing Then Return
                                        opener.Stop()
                                        Try
                                            work(dialog)
                                        Finally
                                            If dialog.Visible Then dialog.Close()
                                        End Try
                                    End Sub
            ' Started before OpenDialog, because nothing after that call runs while the dialog is
            ' up.
            opener.Start()
            Try
                form.OpenDialog(configurationType, spawnParameters)
            Finally
                ' App.MainForm is put back even if opening the dialog fails.
                App.MainForm = previous
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub PFICSale_KeepsTheUnitsSoldAsTyped()
        ' The PFIC is saved on a brand-new 2024 return, and its ID opens the sale editor on it.
        Dim pfic = RENNONOR.DataLayer.TaxPFIC.Save(Nothing, NewTaxReturnID(NewClientID(), 2024), "Fund", 1, Nothing, Nothing, Nothing, Nothing, 2, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(pfic.Success, pfic.ExtendedErrorMessage)
        ' Declared outside the lambda so the value read inside the dialog is still there after the
        ' dialog has closed.
        Dim units As Object = Nothing
        InDialog(GetType(PFICSaleEditor.Configuration), New PFICSaleEditor.SpawnParameters With {.TaxPFICID = CInt(pfic.ReturnValue)},
                 Sub(dialog)
                     Dim box = DirectCast(dialog.Configuration.Fields, PFICSaleEditor.Fields).SaleNoOfUnitsTextBox
                     ' Text is set on the inner editor the way typing would set it, not through
                     ' the Value property.
                     TextBoxTests.Editor(box).Text = "12.25"
                     ' Leaving the box shows the value in its format; Save reads the value back from it.
                     GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                         Invoke(box.Controls.OfType(Of Telerik.WinControls.UI.RadTextBox).First(), {EventArgs.Empty})
                     ' Read after the leave, which is what Save sees.
                     units = box.Value
                 End Sub)
        ' A value rounded or cut while being formatted would not equal 12.25 here.
        Assert.Equal(12.25D, CDec(units))
    End Sub

    <Fact>
    Public Sub Property_WithLastYearsProperty_OffersSaveOnceRentedIsAnswered()
        ' Two returns for one client, 2023 and 2024, so the earlier year's property can serve as
        ' this year's proforma data.
        Dim clientID = NewClientID()
        Dim lastYear = NewTaxReturnID(clientID, 2023)
        Dim thisYear = NewTaxReturnID(clientID, 2024)
        ' A first-version questionnaire, whose Ever Rented the user answers.
        Using conn As New Microsoft.Data.SqlClient.SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Using cmd As New Microsoft.Data.SqlClient.SqlCommand("UPDATE taxreturn SET taxreturntypeid = 1 WHERE taxreturnid = @p0", conn)
                cmd.Parameters.AddWithValue("@p0", thisYear)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Both properties below use this one address, which links last year's row to this year's.
        Dim address = RENNONOR.DataLayer.Address.Save(Nothing, "Town", Nothing, Nothing, "AB1 2CD", 1, 1, Nothing, "1 Street")
        Assert.True(address.Success, address.ExtendedErrorMessage)
        ' Last year's property is this year's proforma data.
        Assert.True(RENNONOR.DataLayer.TaxProperty.Save(Nothing, lastYear, 1, CInt(address.ReturnValue), 200, 0, #5/15/2023#, 2, #1/1/2020#, 250000D, 300000D, Nothing, Nothing, Nothing, 2, Nothing, Nothing, Nothing, 1, 1, 2, 1, 1).Success)
        ' This year's row is saved with different values in several arguments from last year's,
        ' leaving Ever Rented for the editor to answer.
        Dim prop = RENNONOR.DataLayer.TaxProperty.Save(Nothing, thisYear, 1, CInt(address.ReturnValue), Nothing, 10, Nothing, 2, #1/1/2020#, 250000D, 300000D, Nothing, Nothing, Nothing, 2, Nothing, Nothing, Nothing, 2, 1, 2, 1, 1)
        Assert.True(prop.Success, prop.ExtendedErrorMessage)
        ' Filled inside the dialog and checked once it has closed.
        Dim save As PermissionType
        InDialog(GetType(PropertyEditor.Configuration), New PropertyEditor.SpawnParameters With {.TaxPropertyID = CInt(prop.ReturnValue)},
                 Sub(dialog)
                     Dim f = DirectCast(dialog.Configuration.Fields, PropertyEditor.Fields)
                     ' With Ever Rented answered, the rent date and rent days are filled in before
                     ' the Save button's state is read.
                     f.EverRentedYNAnswerIDComboBox.SelectedValue = 1
                     f.ConvertToRentDateDatePicker.Value = #6/1/2024#
                     f.RentDaysTextBox.Value = 100
                     save = f.MainSaveButton.ControlPermissions.CurrentPermissionType
                 End Sub)
        ' Enabled means Save is offered once these answers are in place.
        Assert.Equal(PermissionType.Enabled, save)
    End Sub
End Class
