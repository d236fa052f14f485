Imports Microsoft.Data.SqlClient
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs
Imports TELRAREL.Main
Imports Xunit
Imports DailyImport = TELRAREL.Main.Screens.ExchangeRateDateImport.Details
Imports HolidayEditor = TELRAREL.Main.Screens.TeamHoliday.Editor
Imports OfficeDetails = TELRAREL.Main.Screens.Office.Details
Imports ProjectTypeDetails = TELRAREL.Main.Screens.ProjectType.Details
Imports QAEditor = TELRAREL.Main.Screens.QualityDesc.Editor
Imports TeamLeaveEditor = TELRAREL.Main.Screens.TeamLeave.Editor
Imports TimesheetEditor = TELRAREL.Main.Screens.Timesheet.Editor

''' <summary>
''' Editors whose fields the first commit wires for editing, as the program opens them: Office
''' Details (and job 1530, which mails what it saves), QA Expectations, Public Holidays, Project Type
''' Details closed unsaved, a date picker at its limit, the Daily Exchange Rates import and the hours
''' boxes of a timesheet and a team leave.
''' </summary>
Public Class EditorStateTests
    ''' <summary>
    ''' Adds nothing to MainFormBase; it lets OnMainForm create a new, separate main form for each
    ''' check.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. The data layer is
    ''' opened only while RENNONOR.DataLayer is still Nothing, so it is opened once and then shared.
    ''' OpenDataLayer's result is asserted Null, so any other return fails the test. The current
    ''' user is reloaded as user 1 each time, so permission states are worked out for that user.
    ''' </summary>
    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
    End Sub

    ''' <summary>Runs a check on a fresh, shown main form.</summary>
    Private Shared Sub OnMainForm(check As Action(Of MainFormBase))
        ' App.MainForm is kept so it can be put back afterwards. While the check runs it points at
        ' the test form, because InDialog opens its dialogs through App.MainForm.
        Dim previous = App.MainForm
        Using form As New TestMainForm
            App.MainForm = form
            form.Show()
            Try
                check(form)
            Finally
                ' This runs inside the Using, so App.MainForm is restored before the test form is
                ' disposed, even when the check throws.
                App.MainForm = previous
            End Try
        End Using
    End Sub

    ''' <summary>A click as the button raises it.</summary>
    Private Shared Sub Click(button As RalnoRo.WinForms.Controls.Buttons.Button)
        ' The protected OnClick of the wrapped WinForms button is called by reflection, which
        ' raises its Click event as a user's click would. Tests that care about the button's state
        ' check its permission before calling this.
        GetType(System.Windows.Forms.Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(button.ButtonControl, {EventArgs.Empty})
    End Sub

    ''' <summary>Opens a dialog and works it once it shows.</summary>
    Private Shared Sub InDialog(configurationType As Type, spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters, work As Action(Of DialogForm))
        ' The work runs from a timer tick rather than after OpenDialog, so it fires from the
        ' message loop that runs while the dialog is open. The timer is checked again every 200 ms
        ' until a dialog appears.
        Using opener As New Timer With {.Interval = 200}
            AddHandler opener.Tick, Sub()
                                        ' The most recently opened DialogForm is taken; if none is
                                        ' open yet, the tick returns and the next one tries again.
                                        Dim dialog = Application.OpenForms.OfType(Of DialogForm).LastOrDefault()
                                        If dialog Is Nothing Then Return
                                        ' Stopped before the work runs, so a slow work action, or
                                        ' a dialog it opens, cannot start the same work a second
                                        ' time.
                                        opener.Stop()
                                        Try
                                            work(dialog)
                                        Finally
                                            ' A work that saved and closed the dialog skips this
                                            ' close. One that left the dialog open, or threw, has
                                            ' it closed here, which lets OpenDialog return and the
                                            ' timer be disposed.
                                            If dialog.Visible Then dialog.Close()
                                        End Try
                                    End Sub
            opener.Start()
            ' Called after Start, so the timer is already running when the dialog's loop begins.
            App.MainForm.OpenDialog(configurationType, spawnParameters)
        End Using
    End Sub

    ''' <summary>Types into a number box and leaves it, which shows the value in its format; Save reads the value back from it.</summary>
    Private Shared Function TypedValue(box As MaskedNumericTextBox(Of Decimal), text As String) As Object
        ' Text is put into the box's editor, then OnLeave is raised on the inner RadTextBox as if
        ' focus had moved away. Value is read only after that, so it holds what the leave handling
        ' made of the text; for example, "37.5" must come back as 37.5.
        TextBoxTests.Editor(box).Text = text
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(box.Controls.OfType(Of Telerik.WinControls.UI.RadTextBox).First(), {EventArgs.Empty})
        Return box.Value
    End Function

    Private Shared Sub Execute(sql As String, ParamArray values() As Object)
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OfficeDetails_SavesTheTermsTextsThatJob1530Mails()
        ' An 8-character GUID suffix makes the text unique, so the mail check below can only match
        ' a mail from this run.
        Dim text As String = "Terms " & Guid.NewGuid().ToString("N").Substring(0, 8)
        OnMainForm(Sub(form)
                       form.OpenScreen(GetType(OfficeDetails.Configuration), New OfficeDetails.SpawnParameters With {.OfficeID = 1})
                       ' The screen just opened is the last one in the dock.
                       Dim cfg = form.ScreenDock.Screens.Last.Configuration
                       Dim f = DirectCast(cfg.Fields, OfficeDetails.Fields)
                       For Each box In {f.EngagementLetterTermsTextTextBox, f.EngagementLetterTermsEmailTextTextBox, f.EngagementLetterTermsInfoTextTextBox}
                           ' Each of the three terms boxes must be editable before it is filled,
                           ' and all three get the same text.
                           Assert.Equal(PermissionType.Enabled, box.ControlPermissions.CurrentPermissionType)
                           box.Value = text
                       Next
                       ' The save button must be enabled before it is clicked, because Click
                       ' raises the event whatever state the button is in.
                       Assert.Equal(PermissionType.Enabled, f.MainSaveButton.ControlPermissions.CurrentPermissionType)
                       Click(f.MainSaveButton)
                   End Sub)
        ' Only the email terms field is read back, since that is the text the job puts into the
        ' mail.
        Assert.Equal(text, RENNONOR.DataLayer.Office.Get(1).GetSingleValue(Of String)(Silos.Office.Fields.ENGAGEMENTLETTERTERMSEMAILTEXT))

        ' A letter awaiting its terms, to a client of that office.
        Dim email As String = Guid.NewGuid().ToString("N").Substring(0, 8) & "@127.0.0.1"
        ' The shared attachment text, as Engagement Letter & Info saves it (which expires the cached config).
        Assert.True(RENNONOR.DataLayer.Config_EngagementLetter.Save(1, "Dear client", "Information").Success)
        ' Both statements use @p0, so the letter is created for the client just inserted. That
        ' client belongs to office 1, whose terms were saved above.
        Execute("INSERT INTO client (firstname, lastname, emailaddress, officeid, isactive) VALUES ('Ann', 'Client', @p0, 1, true);" &
                "INSERT INTO engagementletter (clientid, officeid, calendaryear) SELECT clientid, 1, 2026 FROM client WHERE emailaddress = @p0", email)
        ' Files already in the mail folder are noted, so only mails written by this job run are
        ' searched.
        Dim before As New HashSet(Of String)(IO.Directory.GetFiles("/tmp/telrarel-mail/new"))
        Dim result = JobManager.Execute(jobID:=Enums.DBScheduleJob.CustomEngagementLetterTermsEmailerzalvonixTELRAREL)
        ' Checked before reading the folder, so a failed run reports its ResultText instead of an
        ' unclear missing-mail failure.
        Assert.True(result.Result = Enums.EventStatus.Completed, result.ResultText)
        Dim mails = From file In IO.Directory.GetFiles("/tmp/telrarel-mail/new") Where Not before.Contains(file) Select IO.File.ReadAllText(file)
        ' One new mail must carry both the client's unique address and the saved text inside a
        ' paragraph tag.
        Assert.Contains(mails, Function(m) m.Contains(email) AndAlso m.Contains($"<p>{text}</p>"))
    End Sub

    <Fact>
    Public Sub QAExpectations_AddsAnExpectation()
        Dim text As String = "Expect " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' States are collected inside the dialog's timer tick and asserted only once the dialog
        ' and main form are gone.
        Dim states As New List(Of PermissionType)
        OnMainForm(Sub(form)
                       InDialog(GetType(QAEditor.Configuration), New QAEditor.SpawnParameters,
                                Sub(dialog)
                                    Dim f = DirectCast(dialog.Configuration.Fields, QAEditor.Fields)
                                    For Each box In {f.CommsQualityDescTextBox, f.PaperQualityDescTextBox, f.WorkQualityDescTextBox}
                                        states.Add(box.ControlPermissions.CurrentPermissionType)
                                        box.Value = text
                                    Next
                                    ' Picks rows 1 and 2 of the combos, so the database must
                                    ' already hold a job title group 1 and a team role 2.
                                    f.JobTitleGroupIDComboBox.SelectedValue = 1
                                    f.TeamRoleIDComboBox.SelectedValue = 2
                                    ' Alt+S is passed to the configuration's KeyDown as the save
                                    ' shortcut; InDialog closes the dialog afterwards if it is
                                    ' still open.
                                    dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                                End Sub)
                   End Sub)
        Assert.All(states, Sub(s) Assert.Equal(PermissionType.Enabled, s))
        ' All three filters are Nothing. Only WORKQUALITYDESC is matched, since the three texts
        ' are the same.
        Assert.Contains(RENNONOR.DataLayer.QualityDesc.Get(Nothing, Nothing, Nothing).Data.AsEnumerable, Function(r) r.Field(Of String)("WORKQUALITYDESC") = text)
    End Sub

    <Fact>
    Public Sub PublicHoliday_IsOfferedForSaveOnlyWithItsLocation()
        Dim name As String = "Day " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim withoutLocation, withLocation As PermissionType
        OnMainForm(Sub(form)
                       InDialog(GetType(HolidayEditor.Configuration), New HolidayEditor.SpawnParameters,
                                Sub(dialog)
                                    Dim f = DirectCast(dialog.Configuration.Fields, HolidayEditor.Fields)
                                    f.HolidayDateDatePicker.Value = #2026-12-28#
                                    f.HolidayNameTextBox.Value = name
                                    ' Read before any location is chosen. Save is still attempted,
                                    ' so a row saved without a location would show up in the query
                                    ' below.
                                    withoutLocation = f.MainSaveButton.ControlPermissions.CurrentPermissionType
                                    dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                                    f.LocationIDComboBox.SelectedValue = 1
                                    withLocation = f.MainSaveButton.ControlPermissions.CurrentPermissionType
                                    ' The second save, with location 1, is the one expected to
                                    ' write a row.
                                    dialog.Configuration.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.S))
                                End Sub)
                   End Sub)
        Assert.NotEqual(PermissionType.Enabled, withoutLocation)
        Assert.Equal(PermissionType.Enabled, withLocation)
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            ' Every row with this name is listed, with 'none' for a row that has no location. Had
            ' the first save gone through, the result would be "none,1" or "1,none" rather than
            ' "1".
            Dim cmd As New SqlCommand("SELECT string_agg(COALESCE(locationid::text, 'none'), ',') FROM teamholiday WHERE holidayname = @p0", conn)
            cmd.Parameters.AddWithValue("@p0", name)
            Assert.Equal("1", CStr(cmd.ExecuteScalar()))
        End Using
    End Sub

    ''' <summary>Ctrl+W on a screen with unsaved changes closes it as ScreenWindow does.</summary>
    <Fact>
    Public Sub ProjectTypeDetails_ClosedUnsaved_LeavesTheOtherScreensAndMenusUsable()
        OnMainForm(Sub(form)
                       ' Office Details is opened first, so there is another screen that the
                       ' unsaved one can disable.
                       form.OpenScreen(GetType(OfficeDetails.Configuration), New OfficeDetails.SpawnParameters With {.OfficeID = 1})
                       Dim other = form.ScreenDock.Screens.Last
                       form.OpenScreen(GetType(ProjectTypeDetails.Configuration), New ProjectTypeDetails.SpawnParameters With {.ProjectTypeID = 1})
                       Dim cfg = form.ScreenDock.Screens.Last.Configuration
                       ' The edit makes the Project Type screen unsaved. The next asserts show
                       ' that this makes the main form modal and disables the other screen.
                       DirectCast(cfg.Fields, ProjectTypeDetails.Fields).ProjectTypeNameTextBox.Value = "Changed"
                       Assert.True(form.IsModal)
                       Assert.False(other.Enabled)

                       form.CloseScreen(cfg)

                       ' Everything the unsaved edit locked has to be released by CloseScreen
                       ' alone, with no save.
                       Assert.False(form.IsModal)
                       Assert.True(other.Enabled)
                       Assert.Equal(PermissionType.Enabled, form.LeftMenu.ControlPermissions.CurrentPermissionType)
                       Assert.Equal(PermissionType.Enabled, form.TopMenu.ControlPermissions.CurrentPermissionType)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DatePicker_UpPastItsMaximumHoldsTheDateThere()
        ' MaxValue equals the starting Value, so the date is already at its limit.
        Using box As New DatePicker With {.MaxValue = #2026-12-14#, .Value = #2026-12-14#}
            ' Keys go to the single inner WinForms DateTimePicker through its protected OnKeyDown,
            ' as a keypress there would.
            Dim picker = box.Controls.OfType(Of System.Windows.Forms.DateTimePicker).Single
            Dim onKeyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            ' Right selects the day.
            For Each key In {Keys.Right, Keys.Up}
                onKeyDown.Invoke(picker, {New KeyEventArgs(key)})
            Next
            ' Up would move the day past MaxValue, so the date must stay at the maximum.
            Assert.Equal(#2026-12-14#, box.Value.Value)
            onKeyDown.Invoke(picker, {New KeyEventArgs(Keys.Down)})
            ' Down from the maximum gives the day before, which shows the day field is still
            ' selected after the blocked Up.
            Assert.Equal(#2026-12-13#, box.Value.Value)
        End Using
    End Sub

    <Fact>
    Public Sub DailyImport_AfterDiscardingInvalidRowsShowsAndAddsTheValidOnes()
        ' A new source with a unique name keeps the staged rows and the rates read back apart from
        ' data made by other runs.
        Dim source = RENNONOR.DataLayer.ExchangeRateSource.Save(Nothing, "Editor " & Guid.NewGuid().ToString("N").Substring(0, 8), True)
        Assert.True(source.Success, source.ExtendedErrorMessage)
        Dim seriesName As String = "EURUSD " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The series is saved under currency 3 with the unique name used by staged row 1. Row 2
        ' names a series that does not exist.
        Assert.True(RENNONOR.DataLayer.CurrencySeries.Save(3, Nothing, seriesName, source.ReturnValue).Success)
        ' The staging table is shared, so it is emptied first; leftover rows would change the grid
        ' counts.
        Assert.True(RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute().Success)
        ' Staged as CSVImport_ExchangeRateDate stages a file with one bad row.
        Execute("INSERT INTO exchangeratedateimport (rowno, currencyseriesname, exchangeratedate, exchangeratetousd, exchangeratesourceid) VALUES " &
                "(1, @p0, '2026-06-01', 0.9312, @p1), (2, 'No Such Series', '2026-06-02', 0.9298, @p1)", seriesName, CInt(source.ReturnValue))
        ' Validation runs before the screen opens, so row 1 is expected among the valid rows and
        ' row 2 among the invalid ones.
        Assert.True(RENNONOR.DataLayer.ExchangeRateDateImport_Validate.Execute().Success)

        ' -1 stands for "never read", so a run that never reaches the count fails with -1 rather
        ' than 0.
        Dim shown As Integer = -1
        OnMainForm(Sub(form)
                       form.OpenScreen(GetType(DailyImport.Configuration), New DailyImport.SpawnParameters, False)
                       Dim f = DirectCast(form.ScreenDock.Screens.Last.Configuration.Fields, DailyImport.Fields)
                       f.Tabs.SelectTab(f.ExchangeRateDate_InvalidImportTab.Name)
                       ' Every 100 ms the timer answers Yes to each open RadMessageBox. It keeps
                       ' running through the commit, so a confirmation raised there is answered as
                       ' well.
                       Using yes As New Timer With {.Interval = 100}
                           AddHandler yes.Tick, Sub()
                                                    ' The open forms are copied with ToList first,
                                                    ' because setting DialogResult closes a modal box
                                                    ' and changes OpenForms.
                                                    For Each box In Application.OpenForms.OfType(Of Telerik.WinControls.RadMessageBoxForm).ToList
                                                        box.DialogResult = DialogResult.Yes
                                                    Next
                                                End Sub
                           yes.Start()
                           Click(f.DiscardInvalidRowsButton)
                           ' Lets pending messages run, so the valid grid shows the result of the
                           ' discard before its rows are counted.
                           Application.DoEvents()
                           ' A grid with no Data counts as 0; one row, the valid one, is expected.
                           shown = If(f.ExchangeRateDate_ValidImportGrid.Data?.Rows.Count, 0)
                           Click(f.CommitImportButton)
                       End Using
                   End Sub)
        Assert.Equal(1, shown)
        ' Rates for currency 3 and the new source across the month of the staged rows. Exactly one
        ' row means only the valid row was committed.
        Dim rates = RENNONOR.DataLayer.ExchangeRateDate.Get(3, #2026-06-01#, #2026-06-30#, source.ReturnValue)
        Assert.Equal(1, rates.Data.Rows.Count)
    End Sub

    <Fact>
    Public Sub TimesheetAndTeamLeave_KeepTheHoursAsTyped()
        Dim hours As New List(Of Object)
        OnMainForm(Sub(form)
                       InDialog(GetType(TimesheetEditor.Configuration), New TimesheetEditor.SpawnParameters,
                                Sub(dialog) hours.Add(TypedValue(DirectCast(dialog.Configuration.Fields, TimesheetEditor.Fields).TimesheetHoursTextBox, "37.5")))
                       InDialog(GetType(TeamLeaveEditor.Configuration), New TeamLeaveEditor.SpawnParameters,
                                Sub(dialog) hours.Add(TypedValue(DirectCast(dialog.Configuration.Fields, TeamLeaveEditor.Fields).NoOfHoursTextBox, "7.5")))
                   End Sub)
        ' Both values are compared as Decimal, so the typed "37.5" and "7.5" must keep their
        ' decimal part, not come back as 375 or 37.
        Assert.Equal({37.5D, 7.5D}, hours.Select(Function(h) CDec(h)).ToArray())
    End Sub
End Class
