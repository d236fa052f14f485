Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports WebCaptionsList = TELRAREL.Main.Screens.TaxReturnTypeCaption.List

''' <summary>Web Captions: a reload keeps each caption's row apart from the other captions of its TDO version.</summary>
Public Class WebCaptionsListTests

    ''' <summary>
    ''' Opens the shared data layer only on first use, then loads user 1 as the current user.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>Opens Web Captions filtered on the seeded TDO version 4, whose five captions share it, and works it.</summary>
    Private Shared Sub OnVersion4(work As Action(Of Configuration, WebCaptionsList.Fields))
        ' Uses the application's own MainForm, opened through its menu key and never shown.
        ' App.MainForm is restored once work returns.
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                form.OpenMenuOption("TaxReturnTypeCaption_List")
                Dim screen = form.ScreenDock.CurrentScreen.Configuration
                Dim f = DirectCast(screen.Fields, WebCaptionsList.Fields)
                ' Selects version 4, then raises the Filter button's OnClick so the grid loads
                ' that version's captions.
                f.TaxReturnTypeIDFilterComboBox.SelectedValue = 4
                GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(f.FilterPanelFilterButton.ButtonControl, {EventArgs.Empty})
                work(screen, f)
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ErrorRow_GoesBackOntoItsOwnCaptionAmongCaptionsOfOneVersion()
        OnVersion4(Sub(screen, f)
                       ' The caption IDs in their loaded order, compared with the order after the
                       ' reload.
                       Dim ids = f.Grid.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer?)("TAXRETURNTYPECAPTIONID")).ToList()
                       Assert.True(ids.Count > 2)

                       ' The third caption's row, kept with its error as a failed save keeps it.
                       Dim errorRow = f.Grid.Data.Rows(2)
                       ' Sets up the third row as a failed save leaves it: error columns set, and
                       ' the row copied alone into ErrorData.
                       errorRow.SetField("COLUMN_ERRORFLAG", True)
                       errorRow.SetField("COLUMN_ERRORTEXT", "* The caption could not be saved")
                       ' Clone copies only the table's structure, so ErrorData holds nothing but
                       ' the imported row.
                       f.Grid.ErrorData = f.Grid.Data.Clone()
                       f.Grid.ErrorData.ImportRow(errorRow)
                       ' The grid is marked dirty before Refresh, as after a save.
                       f.Grid.IsDirty = True
                       screen.Refresh()

                       Dim rows = f.Grid.Data.AsEnumerable().ToList()
                       ' The ID order is unchanged and only the third row carries the error flag,
                       ' so the error went back onto its own caption and not another of version 4.
                       Assert.Equal(ids, rows.Select(Function(r) r.Field(Of Integer?)("TAXRETURNTYPECAPTIONID")).ToList())
                       Assert.Equal({False, False, True}, rows.Take(3).Select(Function(r) r.Field(Of Boolean)("COLUMN_ERRORFLAG")).ToArray())
                   End Sub)
    End Sub

    <Fact>
    Public Sub Reload_KeepsTheChosenCaptionSelected()
        Dim chosen, selected As Object
        OnVersion4(Sub(screen, f)
                       ' The third caption chosen, then the list reloads as it does after its editor saves.
                       Dim v = f.Grid.Controls.OfType(Of DataGridView).Single
                       ' Takes the first visible cell of the third row, because WinForms refuses a
                       ' hidden cell as CurrentCell.
                       v.CurrentCell = v.Rows(2).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
                       chosen = f.Grid.CurrentRow.DataRow("TAXRETURNTYPECAPTIONID")
                       f.Grid.IsDirty = True
                       screen.Refresh()
                       selected = f.Grid.CurrentRow.DataRow("TAXRETURNTYPECAPTIONID")
                   End Sub)
        ' Compared after the form is gone; both values were captured inside the callback.
        Assert.Equal(chosen, selected)
    End Sub
End Class
