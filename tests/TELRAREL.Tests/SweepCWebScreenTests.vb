Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports WebScreenList = TELRAREL.Main.Screens.QuestionScreen.List

''' <summary>
''' Web Screens as the program opens it: a row added with a win screen picked from the grid's combo
''' (whose items show names, not ids) validates and saves under that win screen.
''' </summary>
Public Class SweepCWebScreenTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
    End Sub

    ''' <summary>The screen is not on show, so a click is raised as the button raises it.</summary>
    Private Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub WebScreenAddedWithAPickedWinScreenSaves()
        App.MainForm.OpenScreen(GetType(WebScreenList.Configuration), New WebScreenList.SpawnParameters)
        Dim cfg = App.MainForm.ScreenDock.Screens.Last.Configuration
        Try
            Dim fields = DirectCast(cfg.Fields, WebScreenList.Fields)
            Click(fields.FilterPanelFilterButton)
            Dim v = fields.Grid.Controls.OfType(Of DataGridView).Single

            ' Entering the new-row line, as Mono's view reports it; the grid adds the data row.
            GetType(DataGridView).GetMethod("OnUserAddedRow", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(v, {New DataGridViewRowEventArgs(v.Rows(v.NewRowIndex))})
            Application.DoEvents()
            Dim row = v.CurrentRow

            ' The second win screen picked in the combo's editor.
            v.CurrentCell = row.Cells("WINSCREENID")
            v.BeginEdit(True)
            Dim combo = DirectCast(v.EditingControl, DataGridViewComboBoxEditingControl)
            combo.SelectedIndex = 1
            Dim winScreenID = CInt(combo.SelectedValue)
            v.EndEdit()

            Dim name = "Web " & Guid.NewGuid.ToString("N").Substring(0, 8)
            For Each cellName In {"SCREENNAME", "CAPTION"}
                v.CurrentCell = row.Cells(cellName)
                v.BeginEdit(True)
                v.EditingControl.Text = name
                v.EndEdit()
            Next
            Assert.Equal(PermissionType.Enabled, fields.GridSaveButton.ControlPermissions.CurrentPermissionType)
            Click(fields.GridSaveButton)

            Dim saved = RENNONOR.DataLayer.QuestionScreen.Get(Nothing, Nothing)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)
            Dim savedRow = saved.Data.Rows.Cast(Of DataRow).Single(Function(r) CStr(r("SCREENNAME")) = name)
            Assert.Equal(winScreenID, CInt(savedRow("WINSCREENID")))
        Finally
            App.MainForm.CloseScreen(cfg)
        End Try
    End Sub
End Class
