Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports SourceList = TELRAREL.Main.Screens.ExchangeRateSource.List

''' <summary>
''' An editable list as the program opens it (Exchange Rate Sources): the grid hides its own state
''' columns, and a row typed into the new-row line validates and saves.
''' </summary>
Public Class GridNewRowTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    Private Shared Function View(grid As Grid) As DataGridView
        Return grid.Controls.OfType(Of DataGridView).Single
    End Function

    <Fact>
    Public Sub NewRowTypedIntoTheListValidatesAndSaves()
        App.MainForm.OpenScreen(GetType(SourceList.Configuration), New SourceList.SpawnParameters)
        Dim cfg = App.MainForm.ScreenDock.Screens.Last.Configuration
        Try
            Dim fields = DirectCast(cfg.Fields, SourceList.Fields)
            Dim grid = fields.Grid
            Dim v = View(grid)
            For Each stateColumn In {Grid.COLUMN_ISVALID, Grid.COLUMN_HASCHANGED, Grid.COLUMN_ISDELETED, Grid.COLUMN_ERRORFLAG, Grid.COLUMN_ERRORTEXT, Grid.COLUMN_ERRORBUTTON}
                Assert.False(v.Columns(stateColumn).Visible, stateColumn)
            Next
            Dim nameColumn = v.Columns("EXCHANGERATESOURCENAME")
            Assert.True(nameColumn.Visible)
            Assert.False(nameColumn.ReadOnly)

            ' Entering the new-row line, as Mono's view reports it.
            Dim rowCount = grid.Data.Rows.Count
            GetType(DataGridView).GetMethod("OnUserAddedRow", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(v, {New DataGridViewRowEventArgs(v.Rows(v.NewRowIndex))})
            ' The grid adds the data row once the view has finished moving into the line.
            Application.DoEvents()
            Assert.Equal(rowCount + 1, grid.Data.Rows.Count)
            Assert.NotEqual(PermissionType.Enabled, fields.GridSaveButton.ControlPermissions.CurrentPermissionType)

            Dim name = "Source " & Guid.NewGuid.ToString("N").Substring(0, 8)
            ' Typed into the cell's editor, then the cell is left.
            Assert.True(v.IsCurrentCellInEditMode)
            v.EditingControl.Text = name
            v.EndEdit()
            Assert.Equal(PermissionType.Enabled, fields.GridSaveButton.ControlPermissions.CurrentPermissionType)
            ' The screen is not on show, so the click is raised as the button raises it.
            GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(fields.GridSaveButton.ButtonControl, {EventArgs.Empty})

            Dim saved = RENNONOR.DataLayer.ExchangeRateSource.Get(False)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)
            Assert.Contains(name, saved.Data.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("EXCHANGERATESOURCENAME"))))
        Finally
            App.MainForm.CloseScreen(cfg)
        End Try
    End Sub
End Class
