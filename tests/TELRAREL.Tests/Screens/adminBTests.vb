Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports RoleSecurity = TELRAREL.Main.Screens.DBUserRoleSecurity
Imports TemplateFileList = TELRAREL.Main.Screens.TemplateFile.List

''' <summary>
''' Users > Role Permissions and Data Admin > Template Files, opened as the menu opens them.
''' </summary>
Public Class AdminBTests
    ''' <summary>
    ''' Opens the shared data layer only on first use, then loads user 1 as the current user.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>Opens a menu option on a fresh main form and hands its screen to check.</summary>
    Private Shared Sub OnMenuScreen(menuOption As String, check As Action(Of Object))
        ' Unlike the helpers in the other classes, it neither shows the form nor closes stray
        ' windows. check gets Nothing when no screen opened, which Assert.IsType then fails.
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

    <Fact>
    Public Sub TemplateFileList_ShowsSavedTemplate()
        ' Date.Now.Ticks in the name gives each run's template its own name.
        Dim saved = RENNONOR.DataLayer.TemplateFile.Save(Nothing, "adminB", Nothing, "Template " & Date.Now.Ticks)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        OnMenuScreen("TemplateFile_List",
                     Sub(cfg)
                         ' IsType checks the type and casts in one step.
                         Dim screen = Assert.IsType(Of TemplateFileList.Configuration)(cfg)
                         Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                         Dim grid = DirectCast(screen.Fields, TemplateFileList.Fields).Grid
                         Assert.Contains(grid.Data.AsEnumerable, Function(r) r.Field(Of Integer?)("TEMPLATEFILEID") = CInt(saved.ReturnValue))
                     End Sub)
    End Sub

    ''' <summary>
    ''' The list shows the seeded permissions; the editor opened on the Admin role's row refuses to
    ''' lower it (the Admin and System roles keep full access).
    ''' </summary>
    <Fact>
    Public Sub RoleSecurity_ListsRows_AndEditorKeepsAdminFullAccess()
        ' These are set inside the dialog's tick and asserted after the screen has closed. Their
        ' starting values fail the asserts, so a tick that never ran fails the test.
        Dim rowID As Integer? = Nothing, saveEnabled As Boolean = False, closedOK As Boolean = True, roleShown As Object = Nothing
        OnMenuScreen("DBUserRoleSecurity_List",
                     Sub(cfg)
                         Dim screen = Assert.IsType(Of RoleSecurity.List.Configuration)(cfg)
                         Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                         Dim rows = DirectCast(screen.Fields, RoleSecurity.List.Fields).Grid.Data.AsEnumerable
                         Assert.NotEmpty(rows)
                         ' The permission row whose USERROLEID is 1, the row the editor is opened
                         ' on.
                         rowID = rows.First(Function(r) r.Field(Of Integer)("USERROLEID") = 1).Field(Of Integer?)("DBUSERROLESECURITYID")
                         ' Polls every 200 ms for the editor's DialogForm and works it from the
                         ' tick.
                         Dim closer As New Timer With {.Interval = 200}
                         AddHandler closer.Tick, Sub()
                                                     Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                                     If dialog Is Nothing Then Return
                                                     closer.Stop()
                                                     Dim f = DirectCast(dialog.Configuration.Fields, RoleSecurity.Editor.Fields)
                                                     ' The role name is read only to show that the editor
                                                     ' loaded the row.
                                                     roleShown = f.UserRoleNameTextBox.Value
                                                     ' Chooses permission type 2, away from the stored 1.
                                                     f.PermissionTypeIDComboBox.SelectedValue = 2
                                                     ' Save must stay enabled: the refusal comes when
                                                     ' saving, not by disabling the button.
                                                     saveEnabled = f.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                                                     ' The refusal is shown in a message box; close it once it is up.
                                                     Using okCloser As New Timer With {.Interval = 200}
                                                         ' Closes the newest RadMessageBoxForm on its tick.
                                                         ' This lets the Alt+S below return instead of
                                                         ' waiting on the refusal message box.
                                                         AddHandler okCloser.Tick, Sub() Application.OpenForms.OfType(Of Telerik.WinControls.RadMessageBoxForm).LastOrDefault()?.Close()
                                                         okCloser.Start()
                                                         dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                                                     End Using
                                                     ' DialogResult is read before Close; anything but OK
                                                     ' means the save was not accepted.
                                                     closedOK = dialog.DialogResult = DialogResult.OK
                                                     dialog.Close()
                                                 End Sub
                         closer.Start()
                         App.MainForm.OpenDialog(GetType(RoleSecurity.Editor.Configuration), New RoleSecurity.Editor.SpawnParameters With {.DBUserRoleSecurityID = rowID})
                         ' The timer already stopped itself in its tick and is disposed once
                         ' OpenDialog returns.
                         closer.Dispose()
                     End Sub)

        Assert.NotNull(roleShown)
        Assert.True(saveEnabled)
        Assert.False(closedOK)
        ' Reads the row back from the data layer: its permission type must still be the stored 1.
        Dim stored = RENNONOR.DataLayer.DBUserRoleSecurity.Get(DBUserRoleSecurityID:=rowID)
        Assert.Equal(1, stored.GetSingleValue(Of Integer?)("PERMISSIONTYPEID"))
    End Sub
End Class
