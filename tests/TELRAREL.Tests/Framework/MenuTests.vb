Imports RalnoRo.WinForms.Menu
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Main.Menu
Imports Xunit

Namespace Framework
    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards. Dispose clears
    ''' WFSV.CurrentUser so that no test's permissions carry over to the next.
    ''' </summary>
    Public Class MenuTests
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
            WFSV.CurrentUser = Nothing
        End Sub

        ''' <summary>
        ''' Permissions are set on a fresh CurrentUser before CreateMenus, which fills a new
        ''' LeftMenu and TopMenu. Only the top menu is returned.
        ''' </summary>
        Private Shared Function BuildMenus(ParamArray groups As String()) As TopMenu
            WFSV.CurrentUser = New CurrentUser
            For Each group In groups
                WFSV.CurrentUser.SecurityContext.SetPermissionType(group, PermissionType.Enabled)
            Next
            Dim top As New TopMenu
            MenuManager.CreateMenus(New LeftMenu, top)
            Return top
        End Function

        ''' <summary>The menu item with this Name at any depth, or Nothing.</summary>
        Private Shared Function Find(items As ToolStripItemCollection, name As String) As ToolStripMenuItem
            ' A depth-first search that returns the first ToolStripMenuItem with this name at any
            ' level. Items of other types are skipped.
            For Each item In items.OfType(Of ToolStripMenuItem)
                If item.Name = name Then Return item
                Dim found = Find(item.DropDownItems, name)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        <Fact>
        Public Sub OptionsFollowTheUsersGroups()
            Dim withAdmin = BuildMenus("Admin").MenuStrip.Items
            Assert.NotNull(Find(withAdmin, "Config_Editor"))
            ' With only Admin enabled, the TDO option is absent. The next block shows the reverse
            ' for TDO Submissions.
            Assert.Null(Find(withAdmin, "TaxReturn_List"))

            Dim withoutAdmin = BuildMenus("TDO Submissions").MenuStrip.Items
            Assert.Null(Find(withoutAdmin, "Config_Editor"))
            Assert.NotNull(Find(withoutAdmin, "TaxReturn_List"))
            ' Options without a permission check are there for everyone.
            Assert.NotNull(Find(withoutAdmin, "ChangePassword"))
        End Sub

        <Fact>
        Public Sub ChoosingAnOptionGivesItsNameUnlessTheMenuIsHeld()
            Dim top = BuildMenus("Admin")
            Dim chosen As String = Nothing
            AddHandler top.MenuOptionClicked, Sub(s, e) chosen = e.Name
            Dim item = Find(top.MenuStrip.Items, "Config_Editor")

            ' With the modal permission set to HideParent, clicking the item raises no
            ' MenuOptionClicked, so chosen stays Nothing.
            top.ControlPermissions.ModalPermissionType = PermissionType.HideParent
            item.PerformClick()
            Assert.Null(chosen)

            top.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            ' With the modal permission set to Enabled, the same click reports the item's name.
            item.PerformClick()
            Assert.Equal("Config_Editor", chosen)
        End Sub

        <Fact>
        Public Sub LeftMenuLeavesOutExcludedItems()
            WFSV.CurrentUser = New CurrentUser
            WFSV.CurrentUser.SecurityContext.SetPermissionType("Admin", PermissionType.Enabled)
            Dim left As New LeftMenu
            MenuManager.CreateMenus(left, New TopMenu)
            ' Find with True searches every level of the tree, so no Tools node exists anywhere.
            ' Main is searched among the top nodes only.
            Assert.Empty(left.Nodes.Find("Tools", True))
            Assert.NotEmpty(left.Nodes.Find("Main", False))
        End Sub
    End Class
End Namespace
