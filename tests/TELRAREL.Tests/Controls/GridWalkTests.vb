Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports ProjectTypeDetails = TELRAREL.Main.Screens.ProjectType.Details

''' <summary>
''' A screen's grids and fields as the program leaves them once a grid edit is cancelled: Project
''' Type Details, whose grid edit locks the fields and the other grid.
''' </summary>
Public Class GridWalkTests
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' RENNONOR.DataLayer is shared, so only the first test to need the connection opens it.
    ''' OpenDataLayer returns Nothing on success, which the Assert checks, and each test then runs
    ''' as user 1.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    <Fact>
    Public Sub ProjectTypeDetails_CancelAfterAGridEdit_GivesTheFieldsAndTheOtherGridBack()
        ' App.MainForm is shared, so the form in place before is put back in the Finally once this
        ' test's own form has been used.
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            ' The form is shown so the screen opens on a live form.
            form.Show()
            Try
                form.OpenScreen(GetType(ProjectTypeDetails.Configuration), New ProjectTypeDetails.SpawnParameters With {.ProjectTypeID = 1})
                Dim cfg = form.ScreenDock.Screens.Last.Configuration
                Dim f = DirectCast(cfg.Fields, ProjectTypeDetails.Fields)
                ' Both permissions are taken before the grid edit, so the checks after Cancel
                ' compare against the screen's own starting state rather than fixed values.
                Dim fieldBefore = f.IsActiveCheckBox.ControlPermissions.CurrentPermissionType
                Dim gridBefore = f.ProjectTypeExtensionTypeGrid.ControlPermissions.CurrentPermissionType
                ' An X on an unsaved efficiency row, as the screen's ButtonClick handles it.
                f.ProjectTypeEfficiencyGrid.IsDirty = True
                ' BusinessLogic is non-public, so both it and its GridChanged handler are reached
                ' by reflection. The handler is given Nothing for the row.
                Dim logic = cfg.GetType.GetProperty("BusinessLogic", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(cfg)
                logic.GetType.GetMethod("ProjectTypeEfficiencyGrid_GridChanged").Invoke(logic, {f.ProjectTypeEfficiencyGrid, Nothing})
                ' A dirty grid puts the form into its modal state and disables the check box.
                Assert.True(form.IsModal)
                Assert.Equal(PermissionType.Disabled, f.IsActiveCheckBox.ControlPermissions.CurrentPermissionType)

                ' OnClick is protected, so it is invoked to raise Click on the cancel button as a
                ' user click would.
                GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(f.MainCancelButton.ButtonControl, {EventArgs.Empty})

                ' After Cancel the form leaves its modal state, and both controls return to the
                ' permission each held before the edit.
                Assert.False(form.IsModal)
                Assert.Equal(fieldBefore, f.IsActiveCheckBox.ControlPermissions.CurrentPermissionType)
                Assert.Equal(gridBefore, f.ProjectTypeExtensionTypeGrid.ControlPermissions.CurrentPermissionType)
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
