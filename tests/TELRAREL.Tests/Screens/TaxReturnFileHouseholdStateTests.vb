Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports Files = TELRAREL.Main.Screens.TaxReturnFile.Details
Imports Household = TELRAREL.Main.Screens.TaxReturn_Household.Editor
Imports Member = TELRAREL.Main.Screens.TaxHousehold.Editor

''' <summary>
''' The state rules of a TDO's Files screen (a final return's delete column, Download All) and of
''' its Household section (Add Household Member, the members grid), as the program opens them.
''' </summary>
Public Class TaxReturnFileHouseholdStateTests
    ''' <summary>
    ''' An empty subclass gives the tests a main form made only of the base form's behaviour.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' Runs before each test: it opens the shared data layer if no earlier test has, then makes
    ''' user 1 the current user.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>
    ''' Shared with the drop test. It adds a client with a random "FH" code and starts a 2024 return
    ''' for it, failing the calling test with the data layer's error text if either save fails.
    ''' </summary>
    Friend Shared Function NewTaxReturnID() As Integer
        Dim client = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, "FH" & New Random().Next(1, 99999), Nothing, "Hana", True, "Holder", Nothing, 1, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = RENNONOR.DataLayer.TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Return CInt(taxReturn.ReturnValue)
    End Function

    ''' <summary>
    ''' Raises the wrapped WinForms button's protected OnClick through reflection, so its handlers
    ''' run as for a user's click.
    ''' </summary>
    Friend Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    ''' <summary>Opens the TDO's Files screen on a fresh main form and works it.</summary>
    Friend Shared Sub OnFiles(taxReturnID As Integer, work As Action(Of Files.Fields))
        ' App.MainForm is swapped for a new shown form and put back in the Finally. The screen
        ' just opened is the last in the dock, and its Fields are handed to the work before the
        ' form is disposed.
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(Files.Configuration), New Files.SpawnParameters With {.TaxReturnID = taxReturnID})
                work(DirectCast(form.ScreenDock.Screens.Last.Configuration.Fields, Files.Fields))
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    ''' <summary>Works the dialog that open opens, once it shows.</summary>
    Friend Shared Sub InDialog(open As Action, work As Action(Of DialogForm))
        ' Dialogs already open are noted first, so a dialog opened from inside another dialog's
        ' work is told apart from the one that opened it.
        Dim shown = Application.OpenForms.OfType(Of DialogForm).ToList()
        ' OpenDialog does not return until the dialog closes, so a WinForms Timer ticking on the
        ' UI thread during its message loop does the work.
        Using opener As New Timer With {.Interval = 200}
            AddHandler opener.Tick, Sub()
                                        Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault(Function(d) Not shown.Contains(d))
                                        ' Waits until the new dialog is visible too, so its Fields
                                        ' are set up before they are used.
                                        If dialog Is Nothing OrElse Not dialog.Visible Then Return
                                        opener.Stop()
                                        Try
                                            work(dialog)
                                        Finally
                                            ' Closing lets the blocked open call return; the timer
                                            ' is disposed once it has.
                                            If dialog.Visible Then dialog.Close()
                                        End Try
                                    End Sub
            ' Started before open, since nothing after open runs until the dialog has closed.
            opener.Start()
            open()
        End Using
    End Sub

    ''' <summary>Opens the return's Household section on a fresh main form and works it.</summary>
    Private Shared Sub OnHousehold(taxReturnID As Integer, work As Action(Of Household.Fields))
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                ' The household editor is a dialog, so it is opened through InDialog and the work
                ' is given its Fields.
                InDialog(Sub() form.OpenDialog(GetType(Household.Configuration), New Household.SpawnParameters With {.TaxReturnID = taxReturnID}),
                         Sub(dialog) work(DirectCast(dialog.Configuration.Fields, Household.Fields)))
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Files_AFinalReturnsGridIsReadOnlyWithoutTheDeleteColumn()
        Dim taxReturnID = NewTaxReturnID()
        ' A uniquely named temp file, uploaded and then linked to the return, so the grid has a
        ' row whose delete column can be checked.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "final-" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, "a statement")
        Dim upload = FileUploadHelper.UploadFile(file, 7, Nothing, Nothing, Nothing, False, Nothing)
        Assert.False(upload.IsCriticalError, upload.UserErrorMessage)
        ' The upload only stores the file; TaxReturnFile.Save ties its FileRefID to the return.
        Assert.True(RENNONOR.DataLayer.TaxReturnFile.Save(Nothing, taxReturnID, upload.FileRefID).Success)

        ' Looks the grid's delete column up by name; a rename would make this lookup fail.
        Dim deleteShown = Function(f As Files.Fields) f.TaxReturnFileGrid.Controls.OfType(Of DataGridView).Single.Columns("TAXRETURNFILEGRID_DELETEBUTTON").Visible
        Dim open, final As Boolean
        ' Checked first on the return while it is still open.
        OnFiles(taxReturnID, Sub(f) open = deleteShown(f))
        ' TaxReturn_Cancel leaves the return final, so the second open shows the final state.
        Assert.True(RENNONOR.DataLayer.TaxReturn_Cancel.Execute(taxReturnID).Success)
        OnFiles(taxReturnID, Sub(f)
                                 final = deleteShown(f)
                                 ' A final return's grid is also ReadOnly as a whole, as well as
                                 ' losing its delete column.
                                 Assert.Equal(PermissionType.ReadOnly, f.TaxReturnFileGrid.ControlPermissions.CurrentPermissionType)
                             End Sub)
        Assert.True(open)
        Assert.False(final)
    End Sub

    <Fact>
    Public Sub Files_DownloadAllIsOfferedOnceAFileIsUploaded()
        Dim taxReturnID = NewTaxReturnID()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "w2-" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, "a statement")
        Dim before, after As PermissionType
        OnFiles(taxReturnID, Sub(f)
                                 ' Read before any file exists, when Download All is expected to
                                 ' be Hidden.
                                 before = f.DownloadAllButton.ControlPermissions.CurrentPermissionType
                                 ' A file dropped on the list, its type chosen, then Save.
                                 f.FileListBox.AddItem(New ListBoxItem(IO.Path.GetFileName(file), file))
                                 f.FileSubTypeIDComboBox.SelectedValue = 7
                                 Click(f.MainSaveButton)
                                 after = f.DownloadAllButton.ControlPermissions.CurrentPermissionType
                                 ' The reload after Save lifts the lock the drop put on the grid.
                                 Assert.Equal(PermissionType.Enabled, f.TaxReturnFileGrid.ControlPermissions.CurrentPermissionType)
                             End Sub)
        Assert.Equal(PermissionType.Hidden, before)
        Assert.Equal(PermissionType.Enabled, after)
        ' Exactly one file row on the return proves the Save uploaded the added item once.
        Assert.Equal(1, RENNONOR.DataLayer.TaxReturnFile.Get(Nothing, taxReturnID, Nothing, Nothing).Data.Rows.Count)
    End Sub

    <Fact>
    Public Sub Household_AddMemberIsOfferedOnlyForYesOnAValidOpenReturn()
        Dim taxReturnID = NewTaxReturnID()
        ' The list mixes two controls: the Add button's state, the answer box's state after the
        ' first choice, then the Add button again after Save, on the final return and on the
        ' invalid one.
        Dim states As New List(Of PermissionType)
        OnHousehold(taxReturnID, Sub(f)
                                     states.Add(f.Main_AddTaxHouseholdButton.ControlPermissions.CurrentPermissionType)
                                     ' Choosing 2 is not saved; the next state shows the answer
                                     ' box is still Enabled so it can be changed.
                                     f.HouseholdYNAnswerIDComboBox.SelectedValue = 2
                                     ' The answer stays open to be changed before Save.
                                     states.Add(f.HouseholdYNAnswerIDComboBox.ControlPermissions.CurrentPermissionType)
                                     f.HouseholdYNAnswerIDComboBox.SelectedValue = 1
                                     Click(f.MainSaveButton)
                                     states.Add(f.Main_AddTaxHouseholdButton.ControlPermissions.CurrentPermissionType)
                                 End Sub)
        ' The same return, made final, is opened again to check the Add button.
        Assert.True(RENNONOR.DataLayer.TaxReturn_Cancel.Execute(taxReturnID).Success)
        OnHousehold(taxReturnID, Sub(f) states.Add(f.Main_AddTaxHouseholdButton.ControlPermissions.CurrentPermissionType))

        ' A second return is marked invalid by nationality with its household answer already
        ' stored, so only the invalid flag can account for a Hidden Add button.
        Dim invalidID = NewTaxReturnID()
        Using conn As New Microsoft.Data.SqlClient.SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            ' Plain SQL sets the flags directly, without going through a data layer save.
            Using cmd As New Microsoft.Data.SqlClient.SqlCommand("UPDATE taxreturn SET isnotvalidnationality = true, householdynanswerid = 1 WHERE taxreturnid = @p0", conn)
                cmd.Parameters.AddWithValue("@p0", invalidID)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        OnHousehold(invalidID, Sub(f) states.Add(f.Main_AddTaxHouseholdButton.ControlPermissions.CurrentPermissionType))

        ' Hidden before an answer, the answer box Enabled, Add Enabled after 1 is saved, then
        ' Hidden on both the final and the invalid return.
        Assert.Equal({PermissionType.Hidden, PermissionType.Enabled, PermissionType.Enabled, PermissionType.Hidden, PermissionType.Hidden}, states.ToArray())
    End Sub

    <Fact>
    Public Sub Household_MembersGridShowsOnceAMemberIsAdded()
        Dim taxReturnID = NewTaxReturnID()
        ' Stores the same answer that the test above saves before Add becomes Enabled, so the
        ' button can be clicked here.
        Assert.True(RENNONOR.DataLayer.TaxReturn_Household.Save(taxReturnID, 1, Nothing, Nothing).Success)
        ' A Guid fragment makes the first name unique, so the row can be found among the members
        ' later.
        Dim name As String = "Mia" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim empty, added As PermissionType
        OnHousehold(taxReturnID, Sub(f)
                                     empty = f.Grid.ControlPermissions.CurrentPermissionType
                                     ' Nested use of InDialog: the household dialog is already
                                     ' open, so the noted list excludes it and the member dialog
                                     ' opened by Add is the one picked up.
                                     InDialog(Sub() Click(f.Main_AddTaxHouseholdButton),
                                              Sub(dialog)
                                                  Dim m = DirectCast(dialog.Configuration.Fields, Member.Fields)
                                                  m.FirstNameTextBox.Value = name
                                                  m.LastNameTextBox.Value = "Member"
                                                  m.HouseholdDaysTextBox.Value = 200
                                                  m.TaxRelationshipIDComboBox.SelectedValue = 5
                                                  m.TSJTypeIDComboBox.SelectedValue = 1
                                                  ' If the Save leaves the member dialog open,
                                                  ' InDialog closes it, and control returns to the
                                                  ' household dialog.
                                                  Click(m.MainSaveButton)
                                              End Sub)
                                     ' Read after the member dialog has closed, when the household
                                     ' screen has taken in the new member.
                                     added = f.Grid.ControlPermissions.CurrentPermissionType
                                 End Sub)
        Assert.Equal(PermissionType.Hidden, empty)
        ' Any state but Hidden counts as the grid being shown.
        Assert.NotEqual(PermissionType.Hidden, added)
        Dim members = RENNONOR.DataLayer.TaxHousehold_List.Get(taxReturnID).Data.AsEnumerable()
        Assert.Contains(members, Function(r) r.Field(Of String)("FIRSTNAME") = name)
    End Sub
End Class
