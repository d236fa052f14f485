Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports UserDetails = TELRAREL.Main.Screens.DBUser.Details

''' <summary>
''' A user's Team Roles: a saved Target cell (shown "40.0 %") is entered and left with Tab as it
''' stands; a figure typed as it shows ("50 %") is saved; a negative one is refused.
''' </summary>
Public Class TeamRoleTargetTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    Private Shared Function Scalar(sql As String, Optional id As Object = Nothing) As Object
        Using conn As New Microsoft.Data.SqlClient.SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Using cmd As New Microsoft.Data.SqlClient.SqlCommand(sql, conn)
                cmd.Parameters.AddWithValue("@p0", If(id, DBNull.Value))
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    <Fact>
    Public Sub Target_EnteredAndLeft_SavesAsShownOrTyped()
        Dim id = CInt(Scalar("INSERT INTO dbuserteamrole (dbuserid, teamroleid, taxauthorityid, maxprojectcomplexityid, targetworkloadpercent) VALUES (2, 4, 1, 2, 0.4) RETURNING dbuserteamroleid"))
        Const target As String = "SELECT targetworkloadpercent FROM dbuserteamrole WHERE dbuserteamroleid = @p0"
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(UserDetails.Configuration), New UserDetails.SpawnParameters With {.DBUserID = 2}, False)
                Dim cfg = form.ScreenDock.CurrentScreen.Configuration
                Dim f = DirectCast(cfg.Fields, UserDetails.Fields)
                f.Tabs.SelectTab("DBUserTeamRole")
                ' Enters the row's Target cell (its editor showing shown), types typed if given and leaves it with Tab.
                Dim tabOut = Sub(shown As String, typed As String)
                                 Dim v = f.DBUserTeamRoleGrid.Controls.OfType(Of DataGridView).Single
                                 v.CurrentCell = v.Rows.Cast(Of DataGridViewRow).Single(Function(r) Equals(DirectCast(r.DataBoundItem, DataRowView)?.Row("DBUSERTEAMROLEID"), id)).Cells("TARGETWORKLOADPERCENT")
                                 v.BeginEdit(True)
                                 Assert.Equal(shown, v.EditingControl.Text)
                                 If typed IsNot Nothing Then v.EditingControl.Text = typed
                                 GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v, {Keys.Tab})
                                 Assert.False(v.IsCurrentCellInEditMode)
                             End Sub
                tabOut("40.0 %", Nothing)
                Assert.False(f.DBUserTeamRoleGrid.IsDirty)
                tabOut("40.0 %", "50 %")
                cfg.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                Assert.Equal(0.5D, CDec(Scalar(target, id)))
                tabOut("50.0 %", "-10 %")
                Assert.NotEqual(PermissionType.Edit, f.DBUserTeamRoleSaveButton.ControlPermissions.CurrentPermissionType)
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
