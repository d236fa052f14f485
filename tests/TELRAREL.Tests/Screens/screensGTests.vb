Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports AffiliationList = TELRAREL.Main.Screens.Affiliation.List
Imports RoleList = TELRAREL.Main.Screens.DBUserRole.List
Imports RoleSecurity = TELRAREL.Main.Screens.DBUserRoleSecurity

''' <summary>
''' Data Admin > Company Affiliations and Users > User Rights Roles / Role Permissions, opened as
''' the menu opens them: a row typed on the grid is saved with Alt+S, and a new role is given a
''' security group it has no permission row for.
''' </summary>
Public Class ScreensGTests
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>Opens a menu option on a fresh main form and hands its screen to check.</summary>
    Private Shared Sub OnMenuScreen(menuOption As String, check As Action(Of Object))
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                form.OpenMenuOption(menuOption)
                check(form.ScreenDock.CurrentScreen?.Configuration)
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    ''' <summary>Adds a row to the grid and types a value into one of its cells, as a user does.</summary>
    Private Shared Sub TypeNewRow(grid As RalnoRo.WinForms.Controls.Grids.Grid, columnName As String, value As String)
        Dim row = grid.Data.NewRow()
        grid.Data.Rows.Add(row)
        Dim view = grid.Controls.OfType(Of DataGridView).First()
        Dim viewRow = view.Rows.Cast(Of DataGridViewRow).First(Function(r) Not r.IsNewRow AndAlso TypeOf r.DataBoundItem Is DataRowView AndAlso DirectCast(r.DataBoundItem, DataRowView).Row Is row)
        viewRow.Cells(columnName).Value = value
    End Sub

    <Fact>
    Public Sub AffiliationList_SavesTypedRow_AsActive()
        Dim name = "Affiliation " & Date.Now.Ticks
        ' Under Mono a grid bound to an empty table shows no row added to it later, so one is stored first.
        Assert.True(RENNONOR.DataLayer.Affiliation.Save(Nothing, name & " first", False).Success)
        OnMenuScreen("Affiliation_List",
                     Sub(cfg)
                         Dim screen = Assert.IsType(Of AffiliationList.Configuration)(cfg)
                         Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                         TypeNewRow(DirectCast(screen.Fields, AffiliationList.Fields).Grid, "AFFILIATIONNAME", name)
                         screen.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                     End Sub)
        ' The Client screen offers a new client only the active affiliations.
        Dim active = RENNONOR.DataLayer.Affiliation.Get(True)
        Assert.True(active.Success, active.ExtendedErrorMessage)
        Assert.Contains(active.Data.AsEnumerable, Function(r) r.Field(Of String)("AFFILIATIONNAME") = name)
    End Sub

    <Fact>
    Public Sub NewRole_IsGivenASecurityGroup_WithNoPermissionRowYet()
        Dim name = "Role " & Date.Now.Ticks
        OnMenuScreen("DBUserRole_List",
                     Sub(cfg)
                         Dim screen = Assert.IsType(Of RoleList.Configuration)(cfg)
                         Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                         TypeNewRow(DirectCast(screen.Fields, RoleList.Fields).Grid, "USERROLENAME", name)
                         screen.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                     End Sub)
        Dim roles = RENNONOR.DataLayer.DBUserRole.Get()
        Dim roleID = roles.Data.AsEnumerable.Single(Function(r) r.Field(Of String)("USERROLENAME") = name).Field(Of Integer)("USERROLEID")

        Dim closedOK As Boolean = False
        OnMenuScreen("DBUserRoleSecurity_List",
                     Sub(cfg)
                         Dim screen = Assert.IsType(Of RoleSecurity.List.Configuration)(cfg)
                         Dim pair = DirectCast(screen.Fields, RoleSecurity.List.Fields).Grid.Data.AsEnumerable.Single(Function(r) r.Field(Of Integer)("USERROLEID") = roleID AndAlso r.Field(Of String)("SECURITYGROUPNAME") = "Clients Basic Info")
                         Assert.Null(pair.Field(Of Integer?)("DBUSERROLESECURITYID"))
                         Dim closer As New Timer With {.Interval = 200}
                         AddHandler closer.Tick, Sub()
                                                     Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                                     If dialog Is Nothing Then Return
                                                     closer.Stop()
                                                     DirectCast(dialog.Configuration.Fields, RoleSecurity.Editor.Fields).PermissionTypeIDComboBox.SelectedValue = 1
                                                     dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                                                     closedOK = dialog.DialogResult = DialogResult.OK
                                                     If dialog.Visible Then dialog.Close()
                                                 End Sub
                         closer.Start()
                         App.MainForm.OpenDialog(GetType(RoleSecurity.Editor.Configuration), New RoleSecurity.Editor.SpawnParameters With {.DataRow = pair})
                         closer.Dispose()
                     End Sub)

        Assert.True(closedOK)
        Dim granted = RENNONOR.DataLayer.DBUserRoleSecurity.Get()
        Assert.Equal(1, granted.Data.AsEnumerable.Single(Function(r) r.Field(Of Integer)("USERROLEID") = roleID AndAlso r.Field(Of String)("SECURITYGROUPNAME") = "Clients Basic Info").Field(Of Integer?)("PERMISSIONTYPEID"))
    End Sub
End Class
