Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports BlackoutEditor = TELRAREL.Main.Screens.TeamLeaveBlackout.Editor

Namespace Framework
    ''' <summary>
    ''' How a control's layers combine: later layers lift the design baseline, the most restrictive
    ''' of the layers the screens combine wins, the user's group caps everything, and a change made
    ''' in Main_RefreshControlPermissions reaches Save.
    ''' </summary>
    Public Class PermissionRuleTests
        Private Class TestMainForm : Inherits MainFormBase
        End Class

        Public Sub New()
            If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
            WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
            If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
        End Sub

        <Fact>
        Public Sub DesignValueIsLiftedByALaterLayer()
            Using box As New NonMaskedTextBox
                ' TeamLeave.Editor: ReadOnly by design until RefreshState's rules run for the input.
                box.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                box.ControlPermissions.ApplyPermissionType()
                Assert.True(box.IsReadOnly)
                box.ControlPermissions.ResetState()
                box.ControlPermissions.ApplyPermissionType()
                Assert.False(box.IsReadOnly)
                ' TaxReturn_Start: VisibleOnly by design, Edit by dependency once a client is chosen,
                ' and the change shows without another ApplyPermissionType.
                Dim combo As New NonMaskedTextBox
                combo.ControlPermissions.DesignPermissionType = PermissionType.VisibleOnly
                combo.ControlPermissions.ApplyPermissionType()
                Assert.True(combo.IsReadOnly)
                combo.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                Assert.False(combo.IsReadOnly)
                ' Modal lifts nothing: a Save-while-dirty Enabled leaves a read-only display field so.
                Dim display As New NonMaskedTextBox
                display.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                display.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                display.ControlPermissions.ApplyPermissionType()
                Assert.True(display.IsReadOnly)
            End Using
        End Sub

        <Fact>
        Public Sub MostRestrictiveOfTheCombinedLayersWins()
            WFSV.CurrentUser.SecurityContext.SetPermissionType("Fees", PermissionType.ReadOnly)
            Dim p As New ControlPermissions With {.DesignPermissionType = PermissionType.Hidden, .DependencyPermissionType = PermissionType.Edit}
            p.ResetState()
            p.StatePermissionType = PermissionType.LockedViewable
            Assert.Equal(PermissionType.ReadOnly, p.CurrentPermissionType)
            p.ResetState()
            Assert.Equal(PermissionType.Enabled, p.CurrentPermissionType)
            ' A rule's None is "not offered" (DBUser.Details' tabs on Add); the next ResetState clears it.
            p.StatePermissionType = PermissionType.None
            Assert.Equal(PermissionType.Hidden, p.CurrentPermissionType)
            p.ResetState()
            Assert.Equal(PermissionType.Enabled, p.CurrentPermissionType)
            p.ModalPermissionType = PermissionType.Disabled
            Assert.Equal(PermissionType.Disabled, p.CurrentPermissionType)
            ' Once the screen drives Modal, its None is "not offered" (DBUser.Details' Save).
            p.ModalPermissionType = PermissionType.None
            Assert.Equal(PermissionType.Disabled, p.CurrentPermissionType)
            p.ResetModalPermissionType()
            Assert.Equal(PermissionType.Enabled, p.CurrentPermissionType)
            ' The user's group caps every layer; a denied group hides.
            p.SecurityGroup = "Fees"
            Assert.Equal(PermissionType.ReadOnly, p.CurrentPermissionType)
            p.SecurityGroup = "Not Granted"
            Assert.Equal(PermissionType.AccessDenied, p.CurrentPermissionType)
        End Sub

        <Fact>
        Public Sub ChangeInMainRefreshControlPermissionsReachesSave()
            Dim saveShown As Boolean? = Nothing
            Dim closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                        If dialog Is Nothing Then Return
                                        closer.Stop()
                                        Dim fields = DirectCast(dialog.Configuration.Fields, BlackoutEditor.Fields)
                                        Dim save = fields.MainSaveButton
                                        Dim before = save.Visible AndAlso save.Enabled
                                        ' A date typed in: the screen's ValueChanged handler calls
                                        ' Main_RefreshControlPermissions, which sets Save's Modal layer.
                                        fields.FromDateDatePicker.Value = New Date(2031, 3, 2)
                                        fields.ToDateDatePicker.Value = New Date(2031, 3, 4)
                                        saveShown = Not before AndAlso save.Visible AndAlso save.Enabled
                                        ' The click saves and closes the dialog.
                                        CType(save.ButtonControl, System.Windows.Forms.Button).PerformClick()
                                        If dialog.Visible Then dialog.Close()
                                    End Sub
            closer.Start()
            Dim result = App.MainForm.OpenDialog(GetType(BlackoutEditor.Configuration), New BlackoutEditor.SpawnParameters)
            closer.Dispose()

            Assert.True(saveShown)
            Assert.Equal(DialogResult.OK, result.Result)
            Dim saved = RENNONOR.DataLayer.TeamLeaveBlackout.Get(DirectCast(result.Fields, BlackoutEditor.Fields).TeamLeaveBlackoutID, Nothing, Nothing, Nothing)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)
            Assert.Equal(New Date(2031, 3, 2), CDate(saved.Data.Rows(0)("FROMDATE")))
        End Sub
    End Class
End Namespace
