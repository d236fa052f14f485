Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports DependentEditor = TELRAREL.Main.Screens.TaxReturn_Dependent.Editor

''' <summary>
''' A TDO submission's section editors as the program opens them from the Sections grid.
''' </summary>
Public Class TaxReturnWalkTests
    ''' <summary>
    ''' A bare subclass of MainFormBase, so the test has a concrete main form to show and to open
    ''' the dialog from.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' The data layer is shared and static, so it is opened only on first use, and the test fails
    ''' if OpenDataLayer returns anything but Nothing. User 1 is loaded as the current user before
    ''' any screen opens.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    <Fact>
    Public Sub Dependents_KeepsItsCombosOpenAfterAComboChangeAndASave()
        ' The client code takes a random suffix from 1 to 99998, so repeated runs rarely reuse
        ' one.
        Dim client = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, "TW" & New Random().Next(1, 99999), Nothing, "Walt", True, "Walk", Nothing, 1, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        ' Starts a 2024 return for the new client. Its ReturnValue is the ID that spawns the
        ' editor and reads the dependent section back afterwards.
        Dim taxReturn = RENNONOR.DataLayer.TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Dim taxReturnID = CInt(taxReturn.ReturnValue)
        ' Filled inside the timer's tick and asserted only once the dialog has gone.
        Dim states As New List(Of PermissionType)

        Dim previous = App.MainForm
        ' The editor is worked from the timer's Tick, which polls every 200 ms for the newest
        ' DialogForm while OpenDialog is under way.
        Using form As New TestMainForm, opener As New Timer With {.Interval = 200}
            App.MainForm = form
            form.Show()
            AddHandler opener.Tick, Sub()
                                        Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                        If dialog Is Nothing Then Return
                                        ' The timer is stopped before any work, so the body runs
                                        ' once even if it throws.
                                        opener.Stop()
                                        Try
                                            Dim f = DirectCast(dialog.Configuration.Fields, DependentEditor.Fields)
                                            ' Save is pressed by invoking the protected
                                            ' Button.OnClick through reflection. This raises Click
                                            ' without moving focus or needing the button on
                                            ' screen.
                                            Dim save = Sub() GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                                                 Invoke(f.MainSaveButton.ButtonControl, {EventArgs.Empty})
                                            ' Dependents? Yes opens its HOH question; both stay open while unsaved and once saved.
                                            f.DependentYNAnswerIDComboBox.SelectedValue = 1
                                            ' The first state is read after the combo change but
                                            ' before any save.
                                            states.Add(f.DependentYNAnswerIDComboBox.ControlPermissions.CurrentPermissionType)
                                            save()
                                            ' The next two reads come after the first save: both
                                            ' combos must still be Enabled then.
                                            states.Add(f.DependentYNAnswerIDComboBox.ControlPermissions.CurrentPermissionType)
                                            states.Add(f.HOHContributionYNAnswerIDComboBox.ControlPermissions.CurrentPermissionType)
                                            f.HOHContributionYNAnswerIDComboBox.SelectedValue = 1
                                            save()
                                        Finally
                                            ' Closing in Finally leaves no dialog open even when a
                                            ' cast or assert inside the tick fails.
                                            If dialog.Visible Then dialog.Close()
                                        End Try
                                    End Sub
            opener.Start()
            Try
                form.OpenDialog(GetType(DependentEditor.Configuration), New DependentEditor.SpawnParameters With {.TaxReturnID = taxReturnID})
            Finally
                ' App.MainForm is shared by every test, so it is restored even when OpenDialog
                ' throws.
                App.MainForm = previous
            End Try
        End Using

        ' Three entries show that the tick got through all three reads.
        Assert.Equal(3, states.Count)
        Assert.All(states, Sub(s) Assert.Equal(PermissionType.Enabled, s))
        ' The second save is judged by what was stored, not by the combo.
        Dim saved = RENNONOR.DataLayer.TaxReturn_Dependent.Get(taxReturnID, Nothing)
        Assert.Equal(1, saved.GetSingleValue(Of Integer?)(Silos.TaxReturn_Dependent.Fields.HOHCONTRIBUTIONYNANSWERID, True))
    End Sub
End Class
