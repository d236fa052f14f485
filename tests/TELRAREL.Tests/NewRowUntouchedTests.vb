Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports SourceList = TELRAREL.Main.Screens.ExchangeRateSource.List

''' <summary>
''' An editable list (Exchange Rate Sources): Enter in the row just typed moves into the new-row line;
''' the row added there and left untyped is dropped again, so Save stays enabled.
''' </summary>
Public Class NewRowUntouchedTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    Private Shared Sub EnterNewRowLine(v As DataGridView)
        ' As Mono's view reports it; the grid adds the data row once the view has finished moving.
        GetType(DataGridView).GetMethod("OnUserAddedRow", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(v, {New DataGridViewRowEventArgs(v.Rows(v.NewRowIndex))})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub NewRowLeftUntypedIsDropped()
        App.MainForm.OpenScreen(GetType(SourceList.Configuration), New SourceList.SpawnParameters)
        Dim cfg = App.MainForm.ScreenDock.Screens.Last.Configuration
        Try
            Dim fields = DirectCast(cfg.Fields, SourceList.Fields)
            Dim grid = fields.Grid
            Dim v = grid.Controls.OfType(Of DataGridView).Single
            Dim rowCount = grid.Data.Rows.Count

            EnterNewRowLine(v)
            Dim typedRow = v.CurrentRow.Index
            v.EditingControl.Text = "Source " & Guid.NewGuid.ToString("N").Substring(0, 8)
            v.EndEdit()
            Assert.Equal(PermissionType.Enabled, fields.GridSaveButton.ControlPermissions.CurrentPermissionType)

            ' Enter moves into the new-row line: a row is added, and left again with nothing typed.
            EnterNewRowLine(v)
            Assert.Equal(rowCount + 2, grid.Data.Rows.Count)
            v.CurrentCell = v.Rows(typedRow).Cells(v.CurrentCell.ColumnIndex)
            Application.DoEvents()
            Assert.Equal(rowCount + 1, grid.Data.Rows.Count)
            Assert.True(grid.IsDirty)
            Assert.Equal(PermissionType.Enabled, fields.GridSaveButton.ControlPermissions.CurrentPermissionType)
            GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(fields.GridSaveButton.ButtonControl, {EventArgs.Empty})
        Finally
            App.MainForm.CloseScreen(cfg)
        End Try
    End Sub
End Class
