Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports UserDetails = TELRAREL.Main.Screens.DBUser.Details
Imports LocationList = TELRAREL.Main.Screens.Location.List
Imports PriceList = TELRAREL.Main.Screens.ProjectPrice.List

''' <summary>
''' A user's Team Roles: a saved Target cell (shown "40.0 %") is entered and left with Tab as it
''' stands; a figure typed as it shows ("50 %") is saved; a negative one is refused: the cell keeps it, flagged.
''' Work Locations: a Default Vacation figure below its column's MinValue (0) is flagged on the cell and
''' nothing of it is saved; 0 is saved as typed.
''' Standard Fees: letters typed into a fee while another change waits are held in the cell at Save, nothing
''' saved, until Esc gives back the fee and the waiting change saves. An emptied number cell is no value: the
''' new-row line entered there is dropped again once left, and a saved row's emptied figure is judged by its rule.
''' Filter and Clear, pressed while a fee edit waits, keep it for Save.
''' </summary>
Public Class TeamRoleTargetTests
    ''' <summary>
    ''' A bare subclass of MainFormBase that the tests show and open screens on.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' Opens the shared data layer only on first use, then loads user 1 as the current user.
    ''' </summary>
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
        ' Seeds a team role for user 2 with target 0.4. The grid should show this as "40.0 %", and
        ' the returned key finds the row in the grid.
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
                ' Enters the row's Target cell (its editor showing shown), types typed if given and leaves it with Tab; True when it was left.
                Dim tabOut = Function(shown As String, typed As String)
                                 ' Single fails unless the grid wrapper holds exactly one
                                 ' DataGridView.
                                 Dim v = f.DBUserTeamRoleGrid.Controls.OfType(Of DataGridView).Single
                                 ' The row is found by its bound DataRow's key. The ?. skips the
                                 ' new-row line, whose DataBoundItem is Nothing, instead of
                                 ' throwing.
                                 v.CurrentCell = v.Rows.Cast(Of DataGridViewRow).Single(Function(r) Equals(DirectCast(r.DataBoundItem, DataRowView)?.Row("DBUSERTEAMROLEID"), id)).Cells("TARGETWORKLOADPERCENT")
                                 v.BeginEdit(True)
                                 Assert.Equal(shown, v.EditingControl.Text)
                                 If typed IsNot Nothing Then v.EditingControl.Text = typed
                                 ' Tab goes through the protected ProcessDialogKey, as a real Tab
                                 ' key does, so the cell's parsing, validation and commit all run.
                                 GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v, {Keys.Tab})
                                 ' "Left" means edit mode ended with no error text on the cell. A
                                 ' refused value either keeps the editor open or flags the cell,
                                 ' and both give False.
                                 Return Not v.IsCurrentCellInEditMode AndAlso v.CurrentCell.ErrorText = ""
                             End Function
                ' Entering and leaving without typing must leave the grid clean: "40.0 %" has to
                ' parse back to the same 0.4.
                Assert.True(tabOut("40.0 %", Nothing))
                Assert.False(f.DBUserTeamRoleGrid.IsDirty)
                ' "50 %", typed as the cell shows figures, is taken as 0.5, and the Alt+S below
                ' stores exactly 0.5.
                Assert.True(tabOut("40.0 %", "50 %"))
                ' The save comes through the screen's KeyDown, the shortcut path, not the button.
                cfg.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                Assert.Equal(0.5D, CDec(Scalar(target, id)))
                Assert.False(tabOut("50.0 %", "-10 %"))
                ' Once the cell holds the refused figure, the Save button must not be in the Edit
                ' state.
                Assert.NotEqual(PermissionType.Edit, f.DBUserTeamRoleSaveButton.ControlPermissions.CurrentPermissionType)
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Raises Click through the protected OnClick. Focus never moves, so any edit in the grid is
    ''' not left first; MouseClick below is the path that does leave it.
    ''' </summary>
    Private Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub DefaultVacation_BelowItsRange_IsFlaggedAndNotSaved()
        ' The 8-character GUID suffix keeps the location name apart across runs. The seeded
        ' allowances are 20 and 5.
        Dim id = CInt(Scalar("INSERT INTO location (locationname, isactive, timezoneid, defaultworkpatternid, defaultleaveallowance, defaultsickleaveallowance) VALUES ('Range ' || @p0, TRUE, 1, 1, 20, 5) RETURNING locationid", Guid.NewGuid.ToString("N").Substring(0, 8)))
        ' The row was inserted past the data layer, so the save-related location cache is expired
        ' before the list screen reads locations.
        TELRAREL.Common.DAL.Silos.Location.CacheExpiry.ExpireSaveRelatedCache()
        Const allowance As String = "SELECT defaultleaveallowance FROM location WHERE locationid = @p0"
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(LocationList.Configuration), New LocationList.SpawnParameters, False)
                Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, LocationList.Fields)
                ' Filter is pressed so the grid holds rows before the seeded one is looked up.
                Click(f.FilterPanelFilterButton)
                Dim v = f.Grid.Controls.OfType(Of DataGridView).Single
                ' Types into the row's Default Vacation cell and leaves it with Tab, then saves.
                Dim typeAndSave = Sub(typed As String)
                                      ' On the second call the cell can still be editing the
                                      ' refused "-3". In that case the open editor is reused
                                      ' rather than moving the current cell.
                                      If Not v.IsCurrentCellInEditMode Then
                                          v.CurrentCell = v.Rows.Cast(Of DataGridViewRow).Single(Function(r) Equals(DirectCast(r.DataBoundItem, DataRowView)?.Row("LOCATIONID"), id)).Cells("DEFAULTLEAVEALLOWANCE")
                                          v.BeginEdit(True)
                                      End If
                                      v.EditingControl.Text = typed
                                      GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v, {Keys.Tab})
                                      ' Only the -3 pass checks the flag: a figure below MinValue
                                      ' 0 must leave error text on the cell.
                                      If typed = "-3" Then Assert.NotEqual("", v.CurrentCell.ErrorText)
                                      ' Save is pressed even while the cell is flagged; the stored
                                      ' value read next shows what was written.
                                      Click(f.GridSaveButton)
                                  End Sub
                typeAndSave("-3")
                ' Still the seeded 20: nothing of -3 was saved.
                Assert.Equal(20, CInt(Scalar(allowance, id)))
                ' Types 0 over the held -3. Zero is the column's minimum, so it is accepted and
                ' stored.
                typeAndSave("0")
                Assert.Equal(0, CInt(Scalar(allowance, id)))
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EmptyNumberCell_IsNoValue_OnTheNewLineAndOnASavedRow()
        Dim id = CInt(Scalar("INSERT INTO location (locationname, isactive, timezoneid, defaultworkpatternid, defaultleaveallowance, defaultsickleaveallowance) VALUES ('Empty ' || @p0, TRUE, 1, 1, 20, 5) RETURNING locationid", Guid.NewGuid.ToString("N").Substring(0, 8)))
        TELRAREL.Common.DAL.Silos.Location.CacheExpiry.ExpireSaveRelatedCache()
        ' Both allowances are read as one "leave|sick" string, so one comparison checks both. The
        ' seeded "20|5" should become "20|17".
        Const allowances As String = "SELECT defaultleaveallowance || '|' || defaultsickleaveallowance FROM location WHERE locationid = @p0"
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(LocationList.Configuration), New LocationList.SpawnParameters, False)
                Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, LocationList.Fields)
                Click(f.FilterPanelFilterButton)
                Dim v = f.Grid.Controls.OfType(Of DataGridView).Single
                ' Each call re-finds the seeded row's cell, because rows shift as the new-row line
                ' is added and dropped.
                Dim saved = Function(column As String) v.Rows.Cast(Of DataGridViewRow).Single(Function(r) Equals(DirectCast(r.DataBoundItem, DataRowView)?.Row("LOCATIONID"), id)).Cells(column)
                Dim tabKey = Sub() GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v, {Keys.Tab})
                v.CurrentCell = saved("DEFAULTSICKLEAVEALLOWANCE")
                v.BeginEdit(True)
                v.EditingControl.Text = "17"
                tabKey()
                ' Baseline count. Starting an edit on the new-row line makes the grid add another
                ' line, so the count rises by one until that line is left.
                Dim rowCount = v.Rows.Count
                ' Into the new-row line's empty Default Vacation cell, then back to the saved row: the line is dropped again.
                v.CurrentCell = v.Rows(v.NewRowIndex).Cells("DEFAULTLEAVEALLOWANCE")
                v.BeginEdit(True)
                ' DoEvents runs the queued messages so the added line is in place before counting;
                ' the same is done after leaving it.
                Application.DoEvents()
                Assert.Equal(rowCount + 1, v.Rows.Count)
                v.CurrentCell = saved("LOCATIONNAME")
                Application.DoEvents()
                Assert.Equal(rowCount, v.Rows.Count)
                ' MouseClick, not Click: the button takes focus first, so the grid's current cell
                ' is left before Save runs.
                MouseClick(f.GridSaveButton)
                ' The sick figure 17 typed earlier is saved, and the leave figure stays 20.
                Assert.Equal("20|17", Scalar(allowances, id))
                ' A saved row's figure emptied leaves the cell, unflagged; the row's rule refuses it, so nothing is saved.
                v.CurrentCell = saved("DEFAULTLEAVEALLOWANCE")
                v.BeginEdit(True)
                v.EditingControl.Text = ""
                tabKey()
                ' The current cell moved on to the next column, so the emptied cell was left
                ' rather than held in edit.
                Assert.Equal("DEFAULTSICKLEAVEALLOWANCE", v.CurrentCell.OwningColumn.Name)
                Assert.Equal("", saved("DEFAULTLEAVEALLOWANCE").ErrorText)
                MouseClick(f.GridSaveButton)
                ' Still "20|17": the emptied leave figure was not written.
                Assert.Equal("20|17", Scalar(allowances, id))
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    ' A mouse click as the window gets it: the button takes the focus, then is clicked unless that was refused.
    Private Shared Sub MouseClick(button As RalnoRo.WinForms.Controls.Buttons.Button)
        ' ButtonControl is cast to Control to reach its Handle and the protected WndProc.
        Dim control = DirectCast(button.ButtonControl, Control)
        Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Sends WM_LBUTTONDOWN (0x201) with MK_LBUTTON as wParam, then WM_LBUTTONUP (0x202). Both
        ' carry the point (5, 5) packed as x in the low word and y in the high word of lParam.
        ' They go straight into WndProc, so both are handled before the call returns.
        wndProc.Invoke(control, {Message.Create(control.Handle, &H201, New IntPtr(1), New IntPtr(&H50005))})
        wndProc.Invoke(control, {Message.Create(control.Handle, &H202, IntPtr.Zero, New IntPtr(&H50005))})
    End Sub

    <Fact>
    Public Sub StandardFee_LettersWhileAChangeWaits_AreHeldUntilEsc()
        ' Seeds a 2027 fee of 0; the year filter below brings this row into the grid.
        Dim id = CInt(Scalar("INSERT INTO projectprice (calendaryear, currencyid, projectcomplexityid, projecttypeid, standardprice) VALUES (2027, 1, 1, 1, 0) RETURNING projectpriceid"))
        Const price As String = "SELECT standardprice FROM projectprice WHERE projectpriceid = @p0"
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(PriceList.Configuration), New PriceList.SpawnParameters, False)
                Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, PriceList.Fields)
                f.CalendarYearFilterComboBox.SelectedValue = 2027
                Click(f.FilterPanelFilterButton)
                Dim v = f.Grid.Controls.OfType(Of DataGridView).Single
                ' Each call re-enters the fee cell and sets the editor's text. Focus puts the
                ' keyboard focus in the editor, so a later mouse click on Save has to take it from
                ' there.
                Dim type = Sub(typed As String)
                               v.CurrentCell = v.Rows.Cast(Of DataGridViewRow).Single(Function(r) Equals(DirectCast(r.DataBoundItem, DataRowView)?.Row("PROJECTPRICEID"), id)).Cells("STANDARDPRICE")
                               v.BeginEdit(True)
                               v.EditingControl.Focus()
                               v.EditingControl.Text = typed
                           End Sub
                ' "5" is committed by Tab and becomes the change that waits for Save.
                type("5")
                GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v, {Keys.Tab})
                ' Letters are typed into the same fee while 5 waits unsaved.
                type("abc")
                ' Saving by mouse has to leave the editor holding "abc". The asserts that follow
                ' check the text is held, the cell flagged and the stored fee still 0.
                MouseClick(f.GridSaveButton)
                Assert.Equal("abc", v.EditingControl?.Text)
                Assert.NotEqual("", v.CurrentCell.ErrorText)
                Assert.Equal(0D, CDec(Scalar(price, id)))
                ' Esc cancels the letters and gives back the waiting 5, which the next save then
                ' writes.
                GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v, {Keys.Escape})
                MouseClick(f.GridSaveButton)
                Assert.Equal(5D, CDec(Scalar(price, id)))
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub StandardFee_FilterOrClearWhileAnEditWaits_KeepsTheEdit()
        Dim id = CInt(Scalar("INSERT INTO projectprice (calendaryear, currencyid, projectcomplexityid, projecttypeid, standardprice) VALUES (2026, 1, 1, 1, 0) RETURNING projectpriceid"))
        Const price As String = "SELECT standardprice FROM projectprice WHERE projectpriceid = @p0"
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(PriceList.Configuration), New PriceList.SpawnParameters, False)
                Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, PriceList.Fields)
                f.CalendarYearFilterComboBox.SelectedValue = 2026
                Click(f.FilterPanelFilterButton)
                Dim v = f.Grid.Controls.OfType(Of DataGridView).Single
                ' A function, so each check re-finds the cell rather than holding a cell that a
                ' reload would replace.
                Dim cell = Function() v.Rows.Cast(Of DataGridViewRow).Single(Function(r) Equals(DirectCast(r.DataBoundItem, DataRowView)?.Row("PROJECTPRICEID"), id)).Cells("STANDARDPRICE")
                v.CurrentCell = cell()
                v.BeginEdit(True)
                v.EditingControl.Text = "5"
                ' Tab commits 5 into the row, which makes the grid dirty.
                GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v, {Keys.Tab})
                Assert.True(f.Grid.IsDirty)
                ' Filter and Clear are read-only while the edit waits: pressed, they reload nothing and clear nothing.
                MouseClick(f.FilterPanelFilterButton)
                ' Still 5 after Filter; a reload would have brought back the stored 0.
                Assert.Equal(5D, CDec(cell().Value))
                MouseClick(f.FilterPanelClearButton)
                ' The year filter is compared as a string and is still 2026 after Clear.
                Assert.Equal("2026", CStr(f.CalendarYearFilterComboBox.SelectedValue))
                Assert.Equal(5D, CDec(cell().Value))
                ' The kept edit is then saved through the real click path.
                MouseClick(f.GridSaveButton)
                Assert.Equal(5D, CDec(Scalar(price, id)))
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
