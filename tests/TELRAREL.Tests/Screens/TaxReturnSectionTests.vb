Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports StartEditor = TELRAREL.Main.Screens.TaxReturn_Start.Editor

''' <summary>
''' A TDO submission's sections as the program saves them: the change log the signed-in user's
''' option asks for, listed for the return; an invalid gift's Save; Home History's derived end
''' dates; the nationality types; the equity-based compensation editor; the property expense
''' types and section; and the Add TDO Submission dialog.
''' </summary>
Public Class TaxReturnSectionTests
    Implements IClassFixture(Of SecurityServiceFixture)

    ''' <summary>
    ''' xUnit builds the SecurityServiceFixture once for the class and passes it to each test
    ''' instance; its Url is read through the shared member. No current user is set here, so the
    ''' tests that need one set it themselves.
    ''' </summary>
    Public Sub New(fixture As SecurityServiceFixture)
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
    End Sub

    Private Shared Function NewTaxReturnID() As Integer
        Dim client = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, "TS" & New Random().Next(1, 99999), Nothing, "Tia", True, "Section", Nothing, 1, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = RENNONOR.DataLayer.TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Return CInt(taxReturn.ReturnValue)
    End Function

    ''' <summary>
    ''' Reads the return's section list and returns the status name of the one row with this
    ''' caption; Single fails the test if the caption is missing or appears twice.
    ''' </summary>
    Private Shared Function SectionStatus(taxReturnID As Integer, caption As String) As String
        Dim list = RENNONOR.DataLayer.TaxReturn_WinScreenList.Get(taxReturnID, Nothing)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        Return list.Data.AsEnumerable().Single(Function(r) r.Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.CAPTION) = caption).Field(Of String)(Silos.TaxReturn_WinScreenList.Fields.QUESTIONSTATUSNAME)
    End Function

    <Fact>
    Public Sub SignIn_TakesTheChangeLogOption_AndASectionSaveIsListedForItsReturn()
        ' Sign-in goes to the fixture's service, and activity logging is made a no-op for this
        ' test.
        SignIn.SecurityWebServiceURL = SecurityServiceFixture.Url
        WFSV.LogUserActivity = Sub(text)
                               End Sub
        ' Cleared before Verify so only Verify can set it, and cleared again in the Finally so the
        ' flag does not carry over into other tests.
        RENNONOR.HasChangeLog = False
        Try
            ' The user's Change Log option ticked (User Options).
            Dim options = RENNONOR.DataLayer.DBUser_Options.Save(1, True, 1)
            Assert.True(options.Success, options.ExtendedErrorMessage)
            ' Verify must pick up user 1's saved option and set HasChangeLog from it.
            Assert.True(SignIn.Verify("admin", "telrarel1"))
            Assert.True(RENNONOR.HasChangeLog)

            Dim taxReturnID = NewTaxReturnID()
            ' A Marital Status save on a fresh return, which is expected to leave a change-log
            ' entry.
            Dim saved = RENNONOR.DataLayer.TaxReturn_MaritalStatus.Save(taxReturnID, 2, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)

            Dim listed = RENNONOR.DataLayer.ChangeLog_List.Get(TaxReturnID:=taxReturnID)
            Assert.True(listed.Success, listed.ExtendedErrorMessage)
            ' The entry is looked up by the return's ID, and its short text is expected to begin
            ' with the section name.
            Assert.Contains(listed.Data.AsEnumerable(), Function(r) r.Field(Of String)(Silos.ChangeLog_List.Fields.SHORTCHANGETEXT).StartsWith("Marital Status"))
        Finally
            RENNONOR.HasChangeLog = False
        End Try
    End Sub

    <Fact>
    Public Sub SelectableSave_IsClickableButNotEditable()
        ' The gift editor's Save while the gift is invalid: clicked, it saves nothing.
        Using save As New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True}
            ' A button built on its own, with no form, shows the permission rules without any
            ' screen logic around them.
            save.ControlPermissions.ModalPermissionType = PermissionType.Selectable
            save.ControlPermissions.ApplyPermissionType()
            ' Selectable keeps the button enabled, so it can be clicked, while its current type is
            ' not Editable.
            Assert.True(save.Enabled)
            Assert.NotEqual(PermissionType.Editable, save.ControlPermissions.CurrentPermissionType)
            ' No second ApplyPermissionType call is made: the next assertion shows the current
            ' type follows the modal type as soon as it is set.
            save.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Assert.Equal(PermissionType.Editable, save.ControlPermissions.CurrentPermissionType)
        End Using
    End Sub

    <Fact>
    Public Sub HomeHistory_EndsTheDayBeforeTheNextHomeStarts()
        Dim taxReturnID = NewTaxReturnID()
        ' The first and third rows have 1 in the argument after the return ID; the row in between
        ' has 2 and starts on 1 Mar.
        Dim first = RENNONOR.DataLayer.TaxHomeHistory.Save(Nothing, taxReturnID, 1, 1, New Date(2024, 1, 1))
        Assert.True(first.Success, first.ExtendedErrorMessage)
        Dim spouse = RENNONOR.DataLayer.TaxHomeHistory.Save(Nothing, taxReturnID, 2, 1, New Date(2024, 3, 1))
        Assert.True(spouse.Success, spouse.ExtendedErrorMessage)
        Dim second = RENNONOR.DataLayer.TaxHomeHistory.Save(Nothing, taxReturnID, 1, 2, New Date(2024, 6, 1))
        Assert.True(second.Success, second.ExtendedErrorMessage)

        Dim endDate = Function(id As Object) RENNONOR.DataLayer.TaxHomeHistory.Get(CInt(id)).GetSingleValue(Of Date?)(Silos.TaxHomeHistory.Fields.ENDDATE, True)
        ' The first row ends on 31 May, the day before the next row with the same leading value
        ' starts on 1 Jun; the 1 Mar row does not end it.
        Assert.Equal(New Date?(New Date(2024, 5, 31)), endDate(first.ReturnValue))
        ' The 1 Mar row has no later row with its leading value, and the latest row has none after
        ' it, so both stay open-ended.
        Assert.Null(endDate(spouse.ReturnValue))
        Assert.Null(endDate(second.ReturnValue))

        ' Deleting the later row clears the end date derived from it, leaving the first row
        ' open-ended again.
        Assert.True(RENNONOR.DataLayer.TaxHomeHistory.Delete(CInt(second.ReturnValue)).Success)
        Assert.Null(endDate(first.ReturnValue))
    End Sub

    <Fact>
    Public Sub DualNationality_IsNotLockedAsAmerican()
        Dim types = RENNONOR.DataLayer.NationalityType.Get(Nothing, Nothing)
        Assert.True(types.Success, types.ExtendedErrorMessage)
        ' Looks up one nationality type by ID; Single fails if the ID is missing or appears twice.
        Dim isAmerican = Function(id As Integer) types.Data.AsEnumerable().Single(Function(r) r.Field(Of Integer?)(Silos.NationalityType.Fields.NATIONALITYTYPEID) = id).Field(Of Boolean)(Silos.NationalityType.Fields.ISAMERICAN)
        Assert.True(isAmerican(1))
        Assert.False(isAmerican(2))
    End Sub

    <Fact>
    Public Sub EquityBasedCompensationEditor_ClosesOnSave()
        ' Its section lists the new row only when the editor closes with OK.
        Dim cfg As New TELRAREL.Main.Screens.TaxEmploymentStockOption_US.Editor.Configuration
        ' IsCloseOnSave is a non-public instance property, so it is read through reflection.
        Dim isCloseOnSave = cfg.GetType().GetProperty("IsCloseOnSave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Assert.True(CBool(isCloseOnSave.GetValue(cfg)))
    End Sub

    <Fact>
    Public Sub PropertyExpense_OffersPropertyTypesOnce_AndIsNotStartedUntilItHasARow()
        Dim taxReturnID = NewTaxReturnID()
        ' A property with no expense rows yet leaves its Property Expense section at Not Started.
        Dim prop = RENNONOR.DataLayer.TaxProperty.Save(Nothing, taxReturnID, 1, Nothing, 200, 0, #5/15/2024#, 2, Nothing, 250000D, 300000D, Nothing, Nothing, Nothing, 2, Nothing, Nothing, Nothing, 1, 1, 2, 1, 1)
        Assert.True(prop.Success, prop.ExtendedErrorMessage)
        Assert.Equal("Not Started", SectionStatus(taxReturnID, "Property Expense"))

        Dim types = RENNONOR.DataLayer.ExpenseType_ByTaxProperty.Get(CInt(prop.ReturnValue))
        Assert.True(types.Success, types.ExtendedErrorMessage)
        Dim names = types.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.ExpenseType_ByTaxProperty.Fields.EXPENSETYPENAME)).ToList()
        ' The same count after Distinct means no type name appears twice.
        Assert.Equal(names.Count, names.Distinct().Count())
        Assert.Contains("Repairs", names)
        Assert.DoesNotContain("Medical", names)

        ' The Repairs type's ID is taken from the list itself, so the saved expense uses a type
        ' offered for this property.
        Dim repairs = types.Data.AsEnumerable().First(Function(r) r.Field(Of String)(Silos.ExpenseType_ByTaxProperty.Fields.EXPENSETYPENAME) = "Repairs").Field(Of Integer)(Silos.ExpenseType_ByTaxProperty.Fields.EXPENSETYPEID)
        Dim saved = RENNONOR.DataLayer.TaxPropertyExpense.Save(Nothing, CInt(prop.ReturnValue), repairs, Nothing, 2, 800D, 1)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        ' One saved expense row, 800 on Repairs, moves the section to Complete.
        Assert.Equal("Complete", SectionStatus(taxReturnID, "Property Expense"))
    End Sub

    <Fact>
    Public Sub AddTDOSubmission_ShowsTheClientSearchButtonWithinItsRow()
        ' This class's constructor sets no user, so user 1 is loaded only if no earlier test has
        ' set one.
        If WFSV.CurrentUser Is Nothing Then WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        WFSV.LogUserActivity = Sub(text)
                               End Sub
        Dim previous = App.MainForm
        Dim button, row As Rectangle
        ' The application's real main form is used, without being shown, because the layout being
        ' checked is the real Add TDO Submission dialog's.
        Using form As New MainForm
            App.MainForm = form
            Try
                ' OpenDialog does not return until the dialog closes, so this timer fires once
                ' after 500 ms on the UI thread, measures the dialog and closes it. Last throws if
                ' no dialog has opened by then.
                Using closer As New Timer With {.Interval = 500}
                    AddHandler closer.Tick, Sub()
                                                closer.Stop()
                                                Dim dialog = Application.OpenForms.OfType(Of RalnoRo.WinForms.Layout.Screens.DialogForm).Last()
                                                Dim search = DirectCast(dialog.Configuration.Fields, StartEditor.Fields).ClientIDSelector_Button
                                                ' Both rectangles are in screen coordinates, so the
                                                ' button's bounds and its parent row's bounds can be
                                                ' compared directly.
                                                button = search.RectangleToScreen(search.ClientRectangle)
                                                row = search.Parent.RectangleToScreen(search.Parent.ClientRectangle)
                                                dialog.Close()
                                            End Sub
                    closer.Start()
                    form.OpenDialog(GetType(StartEditor.Configuration), New StartEditor.SpawnParameters)
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
        ' Contains on a rectangle needs the whole button inside the row, not just an overlap; the
        ' message shows both rectangles when it fails.
        Assert.True(row.Contains(button), $"{button} outside {row}")
    End Sub

End Class
