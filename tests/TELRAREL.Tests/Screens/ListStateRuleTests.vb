Imports Microsoft.Data.SqlClient
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports ClientPriceList = TELRAREL.Main.Screens.ClientPrice.List
Imports DailyRatesList = TELRAREL.Main.Screens.ExchangeRateDate.List
Imports ProjectActionEditor = TELRAREL.Main.Screens.ProjectAction.Editor
Imports TaxReturnList = TELRAREL.Main.Screens.TaxReturn.List
Imports WebCaptionsList = TELRAREL.Main.Screens.TaxReturnTypeCaption.List

''' <summary>
''' State rules that set None (or an alias of it) on a control: it is not offered while the rule
''' holds. Daily Exchange Rates' import buttons follow whether an import is staged; Export to Excel
''' follows whether the list has rows; Project Action's override controls follow the override box.
''' </summary>
Public Class ListStateRuleTests

    ''' <summary>
    ''' Runs before every test: it opens the shared data layer once and reloads user 1 as the
    ''' current user.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>Opens a menu option on a fresh main form; any message box that shows is closed.</summary>
    Private Shared Sub OnMenu(Of TFields)(menuOption As String, test As Action(Of MainForm, Configuration, TFields))
        ' The real MainForm is used, so OpenMenuOption can find the option by its name.
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                Using closer As New Timer With {.Interval = 500}
                    ' Every 500 ms the last open form other than the main form is closed. This
                    ' covers a message box shown while the screen opens, and also any form opened
                    ' later in the test.
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot form)?.Close()
                    closer.Start()
                    form.OpenMenuOption(menuOption)
                    ' The current screen is taken to be the one the menu option opened. A
                    ' different screen type makes the cast to TFields throw.
                    Dim screen = form.ScreenDock.CurrentScreen.Configuration
                    test(form, screen, DirectCast(screen.Fields, TFields))
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    ''' <summary>A click as the button raises it.</summary>
    Private Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Same parameter scheme as a plain execute, but returns the first column of the first row. The
    ''' tests use it both for plain inserts and for INSERT ... RETURNING an ID.
    ''' </summary>
    Private Shared Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function AddClient() As Integer
        ' The code takes a random number from 1 to 99998, and the name a GUID suffix. The new
        ' client's ID is returned from ReturnValue.
        Dim client = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, "LS" & New Random().Next(1, 99999), Nothing, "Lisa", True, "State " & Guid.NewGuid().ToString("N").Substring(0, 8), Nothing, 1, Nothing, 1, 2, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Return CInt(client.ReturnValue)
    End Function

    <Fact>
    Public Sub DailyExchangeRates_PendingImportOfferedOnlyWhileAnImportIsStaged()
        ' Emptied first, so the list opens with nothing staged. The Finally empties the table
        ' again, so rows staged here do not reach other tests.
        Assert.True(RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute().Success)
        Try
            OnMenu(Of DailyRatesList.Fields)("ExchangeRateDate_List",
                Sub(form, screen, f)
                    Assert.Equal(PermissionType.Hidden, f.ViewExchangeRateDateImportButton.ControlPermissions.CurrentPermissionType)
                    Assert.Equal(PermissionType.Enabled, f.EditCSVImport_ExchangeRateDateButton.ControlPermissions.CurrentPermissionType)

                    ' Staged as the CSV import stages a file; the import screen then goes back to the list.
                    Scalar("INSERT INTO exchangeratedateimport (rowno, currencyseriesname, exchangeratedate, exchangeratetousd) VALUES (1, @p0, '2026-07-01', 0.9)", "List " & Guid.NewGuid().ToString("N").Substring(0, 8))
                    ' Reopening the list type with False must land on the existing screen, checked
                    ' by Same. So f still refers to its fields, and the states that follow are the
                    ' rules run again on return.
                    form.OpenScreen(GetType(DailyRatesList.Configuration), New DailyRatesList.SpawnParameters, False)
                    Assert.Same(screen, form.ScreenDock.CurrentScreen.Configuration)
                    Assert.Equal(PermissionType.Enabled, f.ViewExchangeRateDateImportButton.ControlPermissions.CurrentPermissionType)
                    Assert.Equal(PermissionType.Hidden, f.EditCSVImport_ExchangeRateDateButton.ControlPermissions.CurrentPermissionType)

                    ' Committed or cancelled: the list is shown again with no import.
                    Assert.True(RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute().Success)
                    ' The same reopen after the import is deleted; the two buttons must swap back.
                    form.OpenScreen(GetType(DailyRatesList.Configuration), New DailyRatesList.SpawnParameters, False)
                    Assert.Equal(PermissionType.Hidden, f.ViewExchangeRateDateImportButton.ControlPermissions.CurrentPermissionType)
                    Assert.Equal(PermissionType.Enabled, f.EditCSVImport_ExchangeRateDateButton.ControlPermissions.CurrentPermissionType)
                End Sub)
        Finally
            RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute()
        End Try
    End Sub

    <Fact>
    Public Sub ExportToExcel_OfferedOnlyWhileTheListHasRows()
        ' One new client with nothing on it, so the first two lists, filtered to this client, are
        ' empty until the test adds a row.
        Dim clientID = AddClient()

        ' Client Service Fees: the client's fees, none and then one.
        OnMenu(Of ClientPriceList.Fields)("ClientPrice_List",
            Sub(form, screen, f)
                ' The client filter is set on the fields, and Filter reruns the query that the
                ' export rule follows.
                f.ClientID = clientID
                Click(f.FilterPanelFilterButton)
                Assert.Equal(PermissionType.Hidden, f.ExportReportButton.ControlPermissions.CurrentPermissionType)
                ' The letter is inserted directly with RETURNING, so the fee can be saved against
                ' its ID.
                Dim letterID = CInt(Scalar("INSERT INTO engagementletter (currencyid, calendaryear, clientid, officeid) VALUES (1, 2026, @p0, 1) RETURNING engagementletterid", clientID))
                Dim fee = RENNONOR.DataLayer.ClientPrice.Save(Nothing, letterID, 1, 2, 2025, Nothing, 1, 1500D, Nothing, Nothing)
                Assert.True(fee.Success, fee.ExtendedErrorMessage)
                Click(f.FilterPanelFilterButton)
                Assert.Equal(PermissionType.Enabled, f.ExportReportButton.ControlPermissions.CurrentPermissionType)
            End Sub)

        ' TDO Submissions: the client's returns, none and then one.
        OnMenu(Of TaxReturnList.Fields)("TaxReturn_List",
            Sub(form, screen, f)
                f.ClientID = clientID
                Click(f.FilterPanelFilterButton)
                Assert.Equal(PermissionType.Hidden, f.ExportReportButton.ControlPermissions.CurrentPermissionType)
                Dim taxReturn = RENNONOR.DataLayer.TaxReturn_Start.Save(Nothing, clientID, 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
                Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
                Click(f.FilterPanelFilterButton)
                Assert.Equal(PermissionType.Enabled, f.ExportReportButton.ControlPermissions.CurrentPermissionType)
            End Sub)

        ' Web Captions (Suspended when no data): a search that matches nothing, then the seeded captions.
        OnMenu(Of WebCaptionsList.Fields)("TaxReturnTypeCaption_List",
            Sub(form, screen, f)
                ' A GUID search text matches no caption, which gives an empty list. "Bank" is then
                ' expected to match seeded captions.
                f.DBSearchTextFilterTextBox.Value = "No caption " & Guid.NewGuid().ToString("N")
                Click(f.FilterPanelFilterButton)
                Assert.Equal(PermissionType.Hidden, f.ExportReportButton.ControlPermissions.CurrentPermissionType)
                f.DBSearchTextFilterTextBox.Value = "Bank"
                Click(f.FilterPanelFilterButton)
                Assert.Equal(PermissionType.Enabled, f.ExportReportButton.ControlPermissions.CurrentPermissionType)
            End Sub)
    End Sub

    <Fact>
    Public Sub ProjectAction_OverrideControlsOfferedOnlyWhileOverrideIsTicked()
        ' The project belongs to a new client, so the editor opens for a project no other test
        ' changes.
        Dim project = RENNONOR.DataLayer.Project.Save(Nothing, 1, 1, Nothing, 2, Nothing, "Return 2024", 1, 2024, 2024, Nothing, AddClient(), False, Nothing, Nothing)
        Assert.True(project.Success, project.ExtendedErrorMessage)
        Dim states As New List(Of PermissionType)
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                ' The same timer pattern as a dialog helper, written inline here because this test
                ' uses the real MainForm.
                Using opener As New Timer With {.Interval = 200}
                    AddHandler opener.Tick, Sub()
                                                Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                                If dialog Is Nothing Then Return
                                                opener.Stop()
                                                Dim f = DirectCast(dialog.Configuration.Fields, ProjectActionEditor.Fields)
                                                ' Off, on, off tests both directions. Each pass
                                                ' records the combo and then the date picker, which
                                                ' gives the expected order Hidden, Hidden, Enabled,
                                                ' Enabled, Hidden, Hidden.
                                                For Each ticked In {False, True, False}
                                                    f.IsOverrideAddedByCheckBox.IsChecked = ticked
                                                    states.Add(f.OverrideAddedByUIDComboBox.ControlPermissions.CurrentPermissionType)
                                                    states.Add(f.OverrideAddedDateTimeDateTimePicker.ControlPermissions.CurrentPermissionType)
                                                Next
                                                ' Closed without saving, so only the project is
                                                ' written.
                                                dialog.Close()
                                            End Sub
                    opener.Start()
                    form.OpenDialog(GetType(ProjectActionEditor.Configuration), New ProjectActionEditor.SpawnParameters With {.ProjectID = CInt(project.ReturnValue)})
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
        Assert.Equal(New PermissionType() {PermissionType.Hidden, PermissionType.Hidden, PermissionType.Enabled, PermissionType.Enabled, PermissionType.Hidden, PermissionType.Hidden}, states.ToArray())
    End Sub

End Class
