Imports Microsoft.Data.SqlClient
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports ProjectEditor = TELRAREL.Main.Screens.Project.Editor
Imports ProjectTypeDetails = TELRAREL.Main.Screens.ProjectType.Details
Imports ProjectTypeList = TELRAREL.Main.Screens.ProjectType.List

''' <summary>
''' Project Types > Add Project Type: the main fields take their values on Add, Save is offered once
''' every required one holds one, and the saved type's fields are fixed (read-only); Add Project then
''' offers the type, and the project's due date follows its default day, month and year offset.
''' </summary>
Public Class AddProjectTypeTests
    ''' <summary>
    ''' A bare subclass gives the test a main form it can show and open screens on.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' The shared data layer is opened once per process; OpenDataLayer returns Nothing when it
    ''' succeeds.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>
    ''' Clicks go through the WinForms button's protected OnClick, reached by reflection.
    ''' </summary>
    Private Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    Private Shared Function Scalar(sql As String, value As Object) As Object
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                cmd.Parameters.AddWithValue("@p0", value)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' These ten controls are the ones checked for Enabled after Add and ReadOnly after Save.
    ''' </summary>
    Private Shared Function MainFields(f As ProjectTypeDetails.Fields) As RalnoRo.WinForms.Controls.Base.BaseControl()
        Return {f.ProjectTypeCodeTextBox, f.ProjectTypeNameTextBox, f.TaxAuthorityIDComboBox, f.DefaultFilingMethodIDComboBox, f.DefaultDueDayTextBox,
                f.DefaultDueMonthIDComboBox, f.DefaultDueYearOffsetTextBox, f.HasParentProjectCheckBox, f.IsMultiYearCheckBox, f.IsActiveCheckBox}
    End Function

    <Fact>
    Public Sub AddProjectType_TakesItsFieldsOnAdd_IsFixedOnceSaved_AndGivesAProjectItsDueDate()
        Dim name As String = "Type " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(ProjectTypeList.Configuration), New ProjectTypeList.SpawnParameters, False)
                Dim addButton = DirectCast(form.ScreenDock.Screens.Last.Configuration.Fields, ProjectTypeList.Fields).AddProjectTypeButton
                Click(addButton)
                Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, ProjectTypeDetails.Fields)
                ' On Add, every main field starts out editable.
                Assert.All(MainFields(f), Sub(c) Assert.Equal(PermissionType.Enabled, c.ControlPermissions.CurrentPermissionType))
                ' Substring(5) drops the five-character "Type " prefix, so the code is the eight
                ' hex characters.
                f.ProjectTypeCodeTextBox.Value = name.Substring(5)
                f.ProjectTypeNameTextBox.Value = name
                f.TaxAuthorityIDComboBox.SelectedValue = 1
                f.DefaultFilingMethodIDComboBox.SelectedValue = 2
                f.DefaultDueDayTextBox.Value = 30
                f.DefaultDueMonthIDComboBox.SelectedValue = 6
                f.IsMultiYearCheckBox.IsChecked = True

                ' The year offset is still empty: Save is not offered and saves nothing.
                Assert.NotEqual(PermissionType.Enabled, f.MainSaveButton.ControlPermissions.CurrentPermissionType)
                ' Clicking a Save that is not offered must insert nothing, so no row carries the
                ' name yet.
                Click(f.MainSaveButton)
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT count(*) FROM projecttype WHERE projecttypename = @p0", name)))

                ' Filling the year offset completes the required fields, so this Save goes
                ' through.
                f.DefaultDueYearOffsetTextBox.Value = 2
                Click(f.MainSaveButton)
                Dim typeID As Integer? = f.ProjectTypeID
                Assert.NotNull(typeID)
                ' Expected: tax authority 1, filing method 2, day 30, month 6, offset 2,
                ' HasParentProject False (never ticked), IsMultiYear True, IsActive True (not set
                ' by the test), then the code.
                Assert.Equal($"1|2|30|6|2|False|True|True|{name.Substring(5)}", CStr(Scalar("SELECT concat_ws('|', taxauthorityid, defaultfilingmethodid, defaultdueday, defaultduemonthid, defaultdueyearoffset, " &
                    "initcap(hasparentproject::text), initcap(ismultiyear::text), initcap(isactive::text), projecttypecode) FROM projecttype WHERE projecttypename = @p0", name)))
                ' Once saved, every main field turns read-only.
                Assert.All(MainFields(f), Sub(c) Assert.Equal(PermissionType.ReadOnly, c.ControlPermissions.CurrentPermissionType))

                ' Add Project Type again opens an empty screen beside it.
                Click(addButton)
                ' The second Add must open a new, empty screen rather than reuse the saved type's
                ' tab.
                Dim f2 = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, ProjectTypeDetails.Fields)
                Assert.Null(f2.ProjectTypeID)
                Assert.Null(f2.ProjectTypeNameTextBox.Value)

                ' Add Project offers the type; its due date is the 30 June two years after the tax year.
                Dim client = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, name, Nothing, "Due", True, name, Nothing, 1, Nothing, 1, 2, False, 1, Nothing, False, Nothing, Nothing, False)
                Assert.True(client.Success, client.ExtendedErrorMessage)
                Dim offered As Integer?
                ' OpenDialog does not return until the dialog closes, so a timer on the UI thread
                ' polls every 200 ms and fills the dialog once it shows, stopping itself first.
                Using opener As New Timer With {.Interval = 200}
                    AddHandler opener.Tick, Sub()
                                                Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                                If dialog Is Nothing Then Return
                                                opener.Stop()
                                                Dim p = DirectCast(dialog.Configuration.Fields, ProjectEditor.Fields)
                                                p.ProjectTypeIDComboBox.SelectedValue = typeID
                                                ' The value is read back so the assertion after the
                                                ' dialog can check that the combo accepted the new
                                                ' type.
                                                offered = p.ProjectTypeIDComboBox.SelectedValue
                                                p.ProjectComplexityIDComboBox.SelectedValue = 2
                                                p.TaxYearFromComboBox.SelectedValue = 2024
                                                ' Alt+S goes to the configuration's KeyDown as the
                                                ' save shortcut; the dialog is closed if it is still
                                                ' showing so OpenDialog can return.
                                                dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                                                If dialog.Visible Then dialog.Close()
                                            End Sub
                    opener.Start()
                    form.OpenDialog(GetType(ProjectEditor.Configuration), New ProjectEditor.SpawnParameters With {.ClientID = client.ReturnValue})
                End Using
                Assert.Equal(typeID, offered)
                ' Tax year 2024 plus offset 2 gives 2026; with month 6 and day 30 the due date is
                ' 30 June 2026.
                Assert.Equal(#2026-06-30#, CDate(Scalar("SELECT compositeduedate FROM project WHERE clientid = @p0", client.ReturnValue)))
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
