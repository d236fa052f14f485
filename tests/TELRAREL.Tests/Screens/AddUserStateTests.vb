Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports UserDetails = TELRAREL.Main.Screens.DBUser.Details
Imports UserList = TELRAREL.Main.Screens.DBUser.List

''' <summary>
''' Users > Add User: the unsaved user's screen shows neither the Team Roles and Leave Allowances
''' tabs nor Delete User; once the user is saved it shows them, and Delete User deletes the user.
''' </summary>
Public Class AddUserStateTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    Private Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Counts rows for one parameter; the default query counts users by name, and a second query
    ''' can be passed for other tables.
    ''' </summary>
    Private Shared Function UserCount(userName As String, Optional sql As String = "SELECT count(*) FROM dbuser WHERE username = @p0") As Long
        Using conn As New Microsoft.Data.SqlClient.SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Using cmd As New Microsoft.Data.SqlClient.SqlCommand(sql, conn)
                cmd.Parameters.AddWithValue("@p0", userName)
                Return CLng(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    <Fact>
    Public Sub AddUser_OffersTheTabsAndDeleteOnceSaved()
        Dim userName As String = "add" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim previous = App.MainForm
        ' Every 100 ms the timer sets Yes as the result of each open Telerik message box, which
        ' closes it and lets the blocked call continue.
        Using form As New TestMainForm, yes As New Timer With {.Interval = 100}
            App.MainForm = form
            form.Show()
            ' The "has been added" message and Delete's question are answered Yes.
            AddHandler yes.Tick, Sub()
                                     For Each box In Application.OpenForms.OfType(Of Telerik.WinControls.RadMessageBoxForm).ToList
                                         box.DialogResult = DialogResult.Yes
                                     Next
                                 End Sub
            yes.Start()
            Try
                form.OpenScreen(GetType(UserList.Configuration), New UserList.SpawnParameters, False)
                Click(DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, UserList.Fields).AddDBUserButton)
                Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, UserDetails.Fields)
                ' The tab dock is read as a TabControl so its page names can be compared.
                Dim pages = DirectCast(f.Tabs.TabDock, TabControl).TabPages
                ' Before the first save only the Main tab exists and Delete is hidden.
                Assert.Equal({"Main"}, pages.Cast(Of TabPage).Select(Function(p) p.Name))
                Assert.False(f.DeleteButton.Visible)

                f.DisplayNameTextBox.Value = "Added User"
                f.UserInitialsTextBox.Value = "AU"
                f.UserNameTextBox.Value = userName
                f.EmailAddressTextBox.Value = userName & "@127.0.0.1"
                f.UserRoleIDComboBox.SelectedValue = 5
                f.JobTitleIDComboBox.SelectedValue = 2
                f.UserGroupIDComboBox.SelectedValue = 1
                f.LocationIDComboBox.SelectedValue = 1
                f.WorkPatternIDComboBox.SelectedValue = 1
                f.LeaveApproverUIDComboBox.SelectedValue = 1
                f.StartDateDatePicker.Value = Date.Today
                ' The "has been added" message raised by Save is answered by the timer.
                Click(f.MainSaveButton)
                Assert.Equal(1, UserCount(userName))

                ' After saving, the two tabs are added after Main in this order, and Main stays
                ' selected.
                Assert.Equal({"Main", "DBUserTeamRole", "TeamLeaveAllowance"}, pages.Cast(Of TabPage).Select(Function(p) p.Name))
                Assert.Equal("Main", f.Tabs.SelectedTab)
                Assert.Equal(PermissionType.Enabled, f.DeleteButton.ControlPermissions.CurrentPermissionType)
                Assert.True(f.DeleteButton.Visible)
                ' The user name is fixed once the user is saved.
                Assert.Equal(PermissionType.ReadOnly, f.UserNameTextBox.ControlPermissions.CurrentPermissionType)
                ' The ID is taken as text because the allowance query compares dbuserid cast to
                ' text.
                Dim userID As String = CStr(f.DBUserID.Value)
                Const allowances As String = "SELECT count(*) FROM teamleaveallowance WHERE dbuserid::text = @p0"
                ' Saving the user also created exactly one leave allowance row.
                Assert.Equal(1, UserCount(userID, allowances))
                ' Delete's confirmation is answered Yes by the timer.
                Click(f.DeleteButton)
                ' The record and all associated data: its leave allowance goes with it.
                Assert.Equal(0, UserCount(userName))
                Assert.Equal(0, UserCount(userID, allowances))
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
