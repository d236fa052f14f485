Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports Files = TELRAREL.Main.Screens.TaxReturnFile.Details
Imports Screen = TELRAREL.Tests.TaxReturnFileHouseholdStateTests

''' <summary>A TDO's Files: the drop box takes files again once a delete is saved, and a final return's refuses them.</summary>
Public Class TaxReturnFileDropAfterDeleteTests
    ''' <summary>
    ''' Runs before each test: it opens the shared data layer if no earlier test has, then makes
    ''' user 1 the current user.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>Drops a file on the box, as the file manager does, and chooses its type; False when the box refuses drops.</summary>
    Private Shared Function Drop(f As Files.Fields, name As String) As Boolean
        ' Each drop writes a new temp file; the prefix plus a Guid keeps names unique, so the test
        ' can later find a file by its prefix.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), name & "-" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, "a statement")
        Dim list = f.FileListBox.Controls.OfType(Of System.Windows.Forms.ListBox).Single
        ' When the list refuses drops no drag events are raised and False is returned, although
        ' the temp file has already been written.
        If Not list.AllowDrop Then Return False
        ' The data object carries the path as a FileDrop, Copy is the only effect allowed, and
        ' Effect starts as None, so only the handlers can set it to Copy.
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        ' Enter then Drop, in the order a real drag raises them; DragEnter is where the effect is
        ' set.
        For Each handler In {"OnDragEnter", "OnDragDrop"}
            GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {e})
        Next
        ' Chosen after the drop, before the caller's Save.
        f.FileSubTypeIDComboBox.SelectedValue = 7
        ' True only when the handlers accepted the drop as a copy.
        Return e.Effect = DragDropEffects.Copy
    End Function

    <Fact>
    Public Sub Files_AfterADeleteIsSavedADropUploadsUntilTheReturnIsFinal()
        ' Screen is an alias for the Files/Household test class, whose return, click and screen
        ' helpers this test reuses.
        Dim taxReturnID = Screen.NewTaxReturnID()
        Dim dropped As New List(Of Boolean)
        Dim offered As PermissionType
        Screen.OnFiles(taxReturnID, Sub(f)
                                        ' The first drop, saved, uploads a file, so the grid has a
                                        ' row to delete.
                                        dropped.Add(Drop(f, "w2"))
                                        Screen.Click(f.MainSaveButton)
                                        ' The file's X, then Save.
                                        Dim v = f.TaxReturnFileGrid.Controls.OfType(Of DataGridView).Single
                                        ' Row 0 is the only file at this point; its delete button
                                        ' cell is made current before the content click is raised
                                        ' on it.
                                        v.CurrentCell = v.Rows(0).Cells("TAXRETURNFILEGRID_DELETEBUTTON")
                                        GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                            Invoke(v, {New DataGridViewCellEventArgs(v.CurrentCell.ColumnIndex, 0)})
                                        Screen.Click(f.MainSaveButton)
                                        ' This drop comes after the delete has been saved and must
                                        ' be accepted again.
                                        dropped.Add(Drop(f, "1099"))
                                        Screen.Click(f.MainSaveButton)
                                        offered = f.DownloadAllButton.ControlPermissions.CurrentPermissionType
                                    End Sub)
        ' Read through the data layer after the screen has closed, so it shows what the saves
        ' stored.
        Dim files = RENNONOR.DataLayer.TaxReturnFile.Get(Nothing, taxReturnID, Nothing, Nothing).Data.AsEnumerable()
        Assert.Equal(PermissionType.Enabled, offered)
        ' Only one file is left, and it is the one dropped after the delete; the first file's
        ' prefix would fail this.
        Assert.StartsWith("1099-", Assert.Single(files).Field(Of String)("FILENAMEANDEXTENSION"))

        ' After TaxReturn_Cancel the return reopens as final, and its drop box is expected to
        ' refuse.
        Assert.True(RENNONOR.DataLayer.TaxReturn_Cancel.Execute(taxReturnID).Success)
        Screen.OnFiles(taxReturnID, Sub(f) dropped.Add(Drop(f, "final")))
        ' Accepted before the delete, accepted after it, refused on the final return.
        Assert.Equal({True, True, False}, dropped.ToArray())
    End Sub
End Class
