Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Namespace Menu
''' <summary>
''' The menu bar: one drop-down per section (Alt with the section's shortcut key opens it), its
''' subsections as sub-menus and its options as items. A framework control, so that screens can set
''' its permissions (a screen with unsaved changes holds the menus).
''' </summary>
Public Class TopMenu : Inherits BaseControl

    Public Event MenuOptionClicked(sender As Object, e As MenuOptionClickedEventArgs)
    ''' <summary>The menu bar itself.</summary>
    Public ReadOnly Property MenuStrip As New MenuStrip With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Font = New Font("Tahoma", 8.25F)
        Me.Height = MenuStrip.Height
        Me.Controls.Add(MenuStrip)
    End Sub
    Private ReadOnly Property Items As ToolStripItemCollection
        Get
            Return MenuStrip.Items
        End Get
    End Property

    ''' <summary>Builds the menu bar again from the given tree.</summary>
    Public Sub Create(menu As MenuList(Of MenuSection))
        Items.Clear()
        For Each section In menu
            Dim sectionItem As New ToolStripMenuItem(section.TopCaption) With {.Name = section.Name, .Tag = section}
            For Each item In section.Items
                If TypeOf item Is MenuSubSection Then
                    Dim subSection = CType(item, MenuSubSection)
                    Dim subSectionItem As New ToolStripMenuItem(subSection.TopCaption) With {.Name = subSection.Name, .Tag = subSection}
                    For Each menuOption In subSection.MenuOptions
                        subSectionItem.DropDownItems.Add(CreateOptionItem(menuOption))
                    Next
                    sectionItem.DropDownItems.Add(subSectionItem)
                Else
                    sectionItem.DropDownItems.Add(CreateOptionItem(CType(item, MenuOption)))
                End If
            Next
            Items.Add(sectionItem)
        Next
    End Sub
    Private Function CreateOptionItem(menuOption As MenuOption) As ToolStripMenuItem
        Dim optionItem As New ToolStripMenuItem(menuOption.TopCaption) With {.Name = menuOption.Name, .Tag = menuOption}
        If menuOption.ShortCutKeys <> Keys.None Then
            optionItem.ShortcutKeys = menuOption.ShortCutKeys
        End If
        AddHandler optionItem.Click, AddressOf OptionItem_Click
        Return optionItem
    End Function
    Private Sub OptionItem_Click(sender As Object, e As EventArgs)
        ' Not while a screen holds the menus in a modal mode.
        If ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
        RaiseEvent MenuOptionClicked(Me, New MenuOptionClickedEventArgs(CType(CType(sender, ToolStripItem).Tag, MenuOption)))
    End Sub
    ''' <summary>Opens the section whose shortcut (e.g. Alt+M) this is; the main form passes its keys here.</summary>
    Public Function ProcessSectionShortcut(keyData As Keys) As Boolean
        If Not Visible OrElse Not Enabled Then Return False
        For Each sectionItem In Items.OfType(Of ToolStripMenuItem)
            Dim section = TryCast(sectionItem.Tag, MenuSection)
            If section IsNot Nothing AndAlso section.ShortCutKeys <> Keys.None AndAlso section.ShortCutKeys = keyData AndAlso sectionItem.Enabled Then
                sectionItem.ShowDropDown()
                Return True
            End If
        Next
        Return False
    End Function

End Class
End Namespace
