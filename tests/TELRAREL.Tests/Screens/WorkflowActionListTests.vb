Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports WorkflowActionList = TELRAREL.Main.Screens.WorkflowAction.List

''' <summary>
''' Data Admin > Project Data Admin > Workflow Actions, opened as the menu opens it: with "Exclude
''' Universal Actions?" ticked, a workflow type lists its actions, one just saved too; Filter with no
''' Workflow Type (a required filter) shows nothing.
''' </summary>
Public Class WorkflowActionListTests

    Private Shared Sub OnScreen(test As Action(Of WorkflowActionList.Configuration, WorkflowActionList.Fields))
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                Using closer As New Timer With {.Interval = 500}
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot form)?.Close()
                    closer.Start()
                    form.OpenMenuOption("WorkflowAction_List")
                    Dim screen = TryCast(form.ScreenDock.CurrentScreen?.Configuration, WorkflowActionList.Configuration)
                    Assert.NotNull(screen)
                    test(screen, DirectCast(screen.Fields, WorkflowActionList.Fields))
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ExcludingUniversal_ListsTheTypesActions_AndOneJustSaved()
        OnScreen(Sub(screen, fields)
                     ' Saved as the grid saves a row added under workflow type 1, from a status (Paper Filed)
                     ' that no other test moves a project on from.
                     Dim saved = RENNONOR.DataLayer.WorkflowAction.Save(Nothing, "Test Action " & Date.Now.Ticks, 59, True, 3, 3, 1, False, False)
                     Assert.True(saved.Success, saved.ExtendedErrorMessage)
                     Assert.True(fields.IsNotUniversalFilterCheckBox.IsChecked)
                     fields.WorkflowTypeIDFilterComboBox.SelectedValue = 1
                     screen.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.F))
                     Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                     Dim rows = fields.Grid.Data.AsEnumerable
                     Assert.True(rows.Count(Function(r) r.Field(Of Integer?)("WORKFLOWTYPEID") = 1) >= 9)
                     Assert.Contains(rows, Function(r) r.Field(Of Integer?)("WORKFLOWACTIONID") = CInt(saved.ReturnValue))
                 End Sub)
    End Sub

    <Fact>
    Public Sub FilterWithNoWorkflowType_ShowsNothing()
        OnScreen(Sub(screen, fields)
                     Assert.Null(fields.WorkflowTypeIDFilterComboBox.SelectedValue)
                     screen.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.F))
                     Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                     Assert.False(screen.IsContentShowing)
                 End Sub)
    End Sub

End Class
