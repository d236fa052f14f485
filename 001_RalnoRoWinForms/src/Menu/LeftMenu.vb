Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Namespace Menu
''' <summary>
''' The side panel: sections, subsections and options by LeftCaption as a tree, leaving out items
''' with IsExcludeLeftMenu. Clicking an option chooses it. A framework control, so that screens can
''' set its permissions (a screen with unsaved changes holds the menus).
''' </summary>
Public Class LeftMenu : Inherits BaseControl

    Public Event MenuOptionClicked(sender As Object, e As MenuOptionClickedEventArgs)
    Private ReadOnly _tree As New TreeView With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.None, .HideSelection = False, .ShowLines = False, .FullRowSelect = True}

    Public Sub New()
        Me.Width = 200
        Me.Font = New Font("Tahoma", 8.25F)
        Me.Controls.Add(_tree)
        AddHandler _tree.NodeMouseClick, Sub(s, e) ChooseNode(e.Node)
        AddHandler _tree.KeyDown, Sub(s, e)
                                      If e.KeyCode = Keys.Enter Then ChooseNode(_tree.SelectedNode)
                                  End Sub
    End Sub

    ''' <summary>The tree of captions (node Name = item Name).</summary>
    Public ReadOnly Property Nodes As TreeNodeCollection
        Get
            Return _tree.Nodes
        End Get
    End Property

    ''' <summary>Builds the panel again from the given tree.</summary>
    Public Sub Create(menu As MenuList(Of MenuSection))
        _tree.BeginUpdate()
        _tree.Nodes.Clear()
        For Each section In menu.Where(Function(s) Not s.IsExcludeLeftMenu)
            Dim sectionNode As TreeNode = _tree.Nodes.Add(section.Name, section.LeftCaption)
            sectionNode.Tag = section
            For Each item In section.Items.Where(Function(i) Not i.IsExcludeLeftMenu)
                Dim itemNode As TreeNode = sectionNode.Nodes.Add(item.Name, item.LeftCaption)
                itemNode.Tag = item
                If TypeOf item Is MenuSubSection Then
                    For Each menuOption In CType(item, MenuSubSection).MenuOptions.Where(Function(o) Not o.IsExcludeLeftMenu)
                        itemNode.Nodes.Add(menuOption.Name, menuOption.LeftCaption).Tag = menuOption
                    Next
                End If
            Next
            sectionNode.ExpandAll()
        Next
        _tree.EndUpdate()
    End Sub
    Private Sub ChooseNode(node As TreeNode)
        Dim menuOption = TryCast(node?.Tag, MenuOption)
        If menuOption Is Nothing Then Exit Sub
        ' Not while a screen holds the menus in a modal mode.
        If ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
        RaiseEvent MenuOptionClicked(Me, New MenuOptionClickedEventArgs(menuOption))
    End Sub

End Class
End Namespace
